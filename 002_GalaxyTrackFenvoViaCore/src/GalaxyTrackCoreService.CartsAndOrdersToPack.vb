' Handles station requests for pausing pick orders, assigning and looking up carts, and listing
' sales orders to pack. Each public method follows one path: start a stopwatch, read the client
' address, and create a response preset to UnknownError. It then opens a GalaxyTrack SQL
' connection, authenticates the station from the token, raises ClientTransactionReceived, and does
' its work. Finally it logs the elapsed time and stamps CurrentTime. A step that fails sets its
' own error, ClearError marks success, and any path that touches neither returns the preset
' UnknownError.
Imports System.ServiceModel
Imports RenleTro.Logger
Imports RenleTro.Logger.AppLogger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports System.Data.SqlClient


Partial Public Class GalaxyTrackCoreService : Implements ICoreService

''' <summary>
''' All writes go through one command bound to a single transaction, so item updates, the sales
''' order insert and the shipment status change commit together or not at all.
''' </summary>
Public Function PausePickOrder(AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse Implements ICoreService.PausePickOrder
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New CoreResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing
    Dim Success As Boolean = False

    Try
        Using DatCon As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' When this returns False, the error code and message are read from SvcClnt, which the
            ' call fills by reference.
            If TryGetStationOnConnection(DatCon, AuthToken, SvcClnt) Then
                RaiseEvent ClientTransactionReceived(SvcClnt, "PausePickOrder")
                ' The transaction must be set on the command before any statement runs, because
                ' SqlClient rejects commands on a connection with a pending transaction unless
                ' they carry it.
                Dim SqlTx As SqlClient.SqlTransaction = DatCon.BeginTransaction("PausePickOrder")
                Using Cmd As SqlClient.SqlCommand = DatCon.CreateCommand
                    Cmd.Transaction = SqlTx
                    ' Items are updated in list order, and the first failure ends the loop. With
                    ' no items, Success stays False, so nothing later runs and the transaction is
                    ' rolled back.
                    For Each CurItm As GalaxyShipmentItem In PickOrder.Shipment.Items
                        Success = UpdateShipmentItem(Cmd, CurItm)
                        If Not Success Then Exit For
                    Next
                    ' Each later step runs only if every earlier step succeeded, so a failed item
                    ' skips both the sales order insert and the status update.
                    If Success Then Success = InsertSalesOrder(Cmd, PickOrder.SalesOrder)
                    If Success Then Success = UpdateShipmentStatus(Cmd, PickOrder.Shipment)
                End Using
                If Success Then
                    ' If Commit throws, the response gets DatabaseError and a rollback is
                    ' attempted. A failing rollback is only logged, and the commit error stays in
                    ' the response.
                    Try
                        SqlTx.Commit()
                        Resp.ClearError()
                    Catch ex As Exception
                        Call LogMsg(LogLevel.Error, "PsPckOrdr: Error committing transaction: {0}", ex.Message)
                        Resp.SetError(ErrorCode.DatabaseError, ex.Message)
                        Try
                            Success = False
                            Call SqlTx.Rollback()
                        Catch ex1 As Exception
                            Call LogMsg(LogLevel.Error, "PsPckOrdr: Error rolling back after commit error: {0}!", ex1.Message)
                        End Try
                    End Try
                Else
                    ' The response is not changed on this path, so a failed write step returns the
                    ' preset UnknownError to the caller.
                    Try
                        SqlTx.Rollback()
                    Catch ex As Exception
                        Call LogMsg(LogLevel.Error, "PsPckOrdr: Error rolling back after commit error: {0}!", ex.Message)
                    End Try
                End If
            Else
                Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
            End If
        End Using
    Catch ex As Exception
        ' Exceptions from opening or authenticating land here too. Leaving the Using block closes
        ' the connection, which ends any transaction still pending.
        Call LogMsg(LogLevel.Fatal, "PsPckOrdr: An error occurred, updating database: {0}!", ex.Message)
        Resp.SetError(ErrorCode.UnhandledException, ex.Message)
    End Try

    sw.Stop()
    ' Logs even on error paths, with PickOrder written through its string form.
    Call LogMsg(LogLevel.Info, "{0}(PickOrder:{1}) - Elapsed Time: {2}", ClntAddr, PickOrder, sw.ElapsedMilliseconds.ToString)

    ' Set after logging on every path, so callers always get the server time of the reply.
    Resp.CurrentTime = Date.Now
    Return Resp

End Function

''' <summary>
''' Authenticates with OpenConnection and GetStationMaster rather than TryGetStationOnConnection. If
''' GetStationMaster returns Nothing, no error is set and the preset UnknownError is returned.
''' </summary>
Public Function AssignCartToShipment(AuthToken As String, CartId As String, ShipKey As Integer) As CoreResponse Implements ICoreService.AssignCartToShipment
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New CoreResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing

    Using DBConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        If OpenConnection(DBConn, "") Then
            SvcClnt = GetStationMaster(DBConn, AuthToken)
            If SvcClnt IsNot Nothing Then
                If SvcClnt.IsError Then
                    Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
                Else
                    RaiseEvent ClientTransactionReceived(SvcClnt, "AssignCartToShipment")
                    Dim Crt As GalaxyCart = Nothing
                    Dim Loaded As Boolean = TryLoadCart(DBConn, CartId, Crt)
                    ' TryLoadCart has three outcomes: True with Nothing means no such cart, True
                    ' with a cart means proceed, and False means the query itself failed.
                    If Loaded AndAlso Crt Is Nothing Then
                        Resp.SetError(ErrorCode.CartNotFound, "(AssignCartToShipment) Cart Not Found!")
                    ElseIf Loaded Then
                        ' Key and Assigned status are set together before the cart is written back
                        ' with UpdateCart.
                        Crt.ShipKey = ShipKey
                        Crt.Status = CartStatus.Assigned
                        ' UpdateCart writes back the whole loaded cart, so its other fields keep
                        ' the values just read.
                        If UpdateCart(DBConn, Crt) Then
                            Resp.ClearError()
                        Else
                            Resp.SetError(ErrorCode.DatabaseError, "Sql: Error updating Cart with Shipkey")
                        End If
                    Else
                        Resp.SetError(ErrorCode.DatabaseError, "Sql: Error retrieving Cart from database")
                    End If
                End If
            End If
        Else
            Resp.SetError(ErrorCode.DatabaseError, "Sql: Error connecting to database")
        End If
    End Using

    sw.Stop()
    ' The token is replaced by "***" so it never reaches the log.
    Call LogMsg(LogLevel.Info, "{0}(AuthToken: ""{1}"", CartId: '{2}', ShipKey {3}) - Elapsed Time: {4}", ClntAddr, "***", CartId, ShipKey, sw.ElapsedMilliseconds.ToString)
    Resp.CurrentTime = Date.Now
    Return Resp
End Function

''' <summary>
''' Loads the cart straight into Resp.Cart. If TryLoadCart returns False, no error is set and the
''' preset UnknownError remains.
''' </summary>
Public Function LookupCart(AuthToken As String, CartID As String) As CartResponse Implements ICoreService.LookupCart
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New CartResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing

    Using DBConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        If OpenConnection(DBConn, "") Then
            SvcClnt = GetStationMaster(DBConn, AuthToken)
            If SvcClnt IsNot Nothing Then
                If SvcClnt.IsError Then
                    Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
                Else
                    RaiseEvent ClientTransactionReceived(SvcClnt, "LookupCart")
                    ' A True result with Resp.Cart still Nothing means the id matched no cart.
                    If TryLoadCart(DBConn, CartID, Resp.Cart) Then
                        If Resp.Cart Is Nothing Then
                            Call Resp.SetError(ErrorCode.CartNotFound, "(LookupCart) Cart Not Found!")
                        Else
                            Call Resp.ClearError()
                        End If
                    End If
                End If
            End If
        Else
            Call Resp.SetError(ErrorCode.DatabaseError, "Sql: Error connecting to database")
        End If
    End Using

    sw.Stop()
    Call LogMsg(LogLevel.Info, "{0}(AuthToken:{1}, CartID:'{2}') - Elapsed Time: {3}", ClntAddr, Resp.ToString, CartID, sw.ElapsedMilliseconds.ToString)
    Resp.CurrentTime = Date.Now
    Return Resp
End Function

''' <summary>
''' Finds the given cart, then returns every cart that shares its ShipKey. For example, a cart with
''' ShipKey 42 leads to LoadCartsByShipKey(42), which fills CartList with all carts on shipment 42,
''' the given cart included if its stored key is 42.
''' </summary>
Public Function LookupAllShipmentCarts(AuthToken As String, CartID As String) As CartListResponse Implements ICoreService.LookupAllShipmentCarts
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New CartListResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing

    Using DBConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        If OpenConnection(DBConn, "") Then
            SvcClnt = GetStationMaster(DBConn, AuthToken)
            If SvcClnt IsNot Nothing Then
                If SvcClnt.IsError Then
                    Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
                Else
                    RaiseEvent ClientTransactionReceived(SvcClnt, "LookupAllShipmentCarts")
                    Dim FndCrt As GalaxyCart = Nothing
                    If TryLoadCart(DBConn, CartID, FndCrt) Then
                        If FndCrt Is Nothing Then
                            Call Resp.SetError(ErrorCode.ShipmentCartNotFound, "(LookupCart) Cart Not Found!")
                        ElseIf FndCrt.ShipKey = 0 Then
                            Call Resp.SetError(ErrorCode.ShipmentNotFound, "(LookupCart) Cart has no shipment!")
                        ElseIf LoadCartsByShipKey(DBConn, FndCrt.ShipKey, Resp.CartList) Then
                            Call Resp.ClearError()
                        Else
                            Call Resp.SetError(ErrorCode.DatabaseError, "(LookupCart) Db Error finding shipcartlist!")
                        End If
                    Else
                        Call Resp.SetError(ErrorCode.DatabaseError, "(LookupCart) Db Error!")
                    End If
                End If
            End If
        Else
            Call Resp.SetError(ErrorCode.DatabaseError, "Sql: Error connecting to database")
        End If
    End Using

    sw.Stop()
    Call LogMsg(LogLevel.Info, "{0}(AuthToken:{1}, CartID:'{2}') - Elapsed Time: {3}", ClntAddr, Resp.ToString, CartID, sw.ElapsedMilliseconds.ToString)
    Resp.CurrentTime = Date.Now
    Return Resp

End Function

''' <summary>
''' Reverses AssignCartToShipment: the cart keeps its record but gets ShipKey 0 and Dangling status,
''' and no other cart is touched.
''' </summary>
Public Function RemoveCartFromShipments(AuthToken As String, CartId As String) As CoreResponse Implements ICoreService.RemoveCartFromShipments
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New CoreResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing

    Using DBConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        If OpenConnection(DBConn, "") Then
            SvcClnt = GetStationMaster(DBConn, AuthToken)
            If SvcClnt IsNot Nothing Then
                If SvcClnt.IsError Then
                    Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
                Else
                    RaiseEvent ClientTransactionReceived(SvcClnt, "RemoveCartFromShipments")
                    Dim Crt As GalaxyCart = Nothing
                    Dim Loaded As Boolean = TryLoadCart(DBConn, CartId, Crt)
                    If Loaded AndAlso Crt Is Nothing Then
                        Resp.SetError(ErrorCode.CartNotFound, "(RemoveCartFromShipments) Cart Not Found!")
                    ElseIf Loaded Then
                        ' Key and Dangling status are set together before the cart is written
                        ' back, so LookupAllShipmentCarts then reports ShipmentNotFound for this
                        ' cart.
                        Crt.ShipKey = 0
                        Crt.Status = CartStatus.Dangling
                        If UpdateCart(DBConn, Crt) Then
                            Resp.ClearError()
                        Else
                            Resp.SetError(ErrorCode.DatabaseError, "Sql: Error updating Cart with Shipkey")
                        End If
                    Else
                        Resp.SetError(ErrorCode.DatabaseError, "Sql: Error retrieving Cart from database")
                    End If
                End If
            End If
        Else
            Resp.SetError(ErrorCode.DatabaseError, "Sql: Error connecting to database")
        End If
    End Using

    sw.Stop()
    Call LogMsg(LogLevel.Info, "{0}(AuthToken: ""{1}"", CartId: '{2}') - Elapsed Time: {3}", ClntAddr, "***", CartId, sw.ElapsedMilliseconds.ToString)
    Resp.CurrentTime = Date.Now
    Return Resp
End Function

''' <summary>
''' Uses two connections: GalaxyTrack for authentication and per-order lookups, and Sage 500 for the
''' list of orders to pack. Each Sage order is matched to its GalaxyTrack copy by SOKey, and the
''' update counters are compared.
''' </summary>
Public Function GetSalesOrdersToPack(AuthToken As String) As SalesOrderListResponse Implements ICoreService.GetSalesOrdersToPack
    Dim sw As Stopwatch = Stopwatch.StartNew()
    Dim ClntAddr As String = GetClientAddress()
    Dim Resp As New SalesOrderListResponse(ErrorCode.UnknownError, "Unknown error")
    Dim SvcClnt As StationMaster = Nothing

    Using ComCon As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        ' The error is cleared here only to let the Sage step run; that step then sets or clears
        ' it again.
        If TryGetStationOnConnection(ComCon, AuthToken, SvcClnt) Then
            RaiseEvent ClientTransactionReceived(SvcClnt, "GetSalesOrdersToPack")
            Call Resp.ClearError()
        Else
            Resp.SetError(SvcClnt.ErrCode, SvcClnt.ErrMsg)
        End If
        If Not Resp.IsError Then
            ' The Sage connection is opened only after the station is authenticated.
            Using SageCon As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                Dim SageOrdLst As New List(Of SageSalesOrder)
                If OpenConnection(SageCon, "") Then
                    If Not LoadAllSalesOrders(SageCon, SageOrdLst) Then
                        Resp.SetError(ErrorCode.DatabaseError, "Database Error getting Sage orders to pack.")
                    Else
                        Resp.ClearError()
                    End If
                Else
                    Resp.SetError(ErrorCode.DatabaseError, "Cannot connect to Sage database to get orders to pack.")
                End If
                ' If the Sage load or connection fails, SalesOrders is never assigned here, and
                ' only the error goes back.
                If Not Resp.IsError Then
                    Resp.SalesOrders = New List(Of GalaxySalesOrder)
                    For Each SageOrd As SageSalesOrder In SageOrdLst
                        Dim GSo As GalaxySalesOrder = Nothing
                        Dim GErrMsg As String = Nothing
                        ' SOKey is passed as a string. A failed lookup sets DatabaseError with the
                        ' lookup's message, skips that order, and the loop goes on with the next
                        ' one.
                        If Not LoadSalesOrder(ComCon, CStr(SageOrd.SOKey), GSo, GErrMsg) Then
                            Call Resp.SetError(ErrorCode.DatabaseError, GErrMsg)
                        Else
                            ' Errors inside the loop never stop it, and nothing clears them again,
                            ' so one bad order marks the whole response as an error. When several
                            ' orders fail, the response holds the error set last.
                            If GSo Is Nothing Then
                                'This should NEVER happen, but if we have an order in Sage but not GalaxyTrack, the
                                ' order is corrupt.
                                Call LogMsgUncond(LogLevel.Info, "Sage order {0} not found in Galaxy!", SageOrd.TranNo)
                                Call Resp.SetError(ErrorCode.InvalidDbOrder, String.Format("Sage order {0} not found in Galaxy!", SageOrd.TranNo))
                            ElseIf SageOrd.UpdateCounter <> GSo.SOUpdateCounter Then
                                Resp.SetError(ErrorCode.SageOrderOutOfDate, "Sage Sales Order out of date.")
                                Call LogMsgUncond(LogLevel.Info, "SgOrd# {0}: Update counter doesn't match! GalSo: {1}, SagSo: {2}!", SageOrd.TranNo, GSo.SOUpdateCounter, SageOrd.UpdateCounter)
                            End If
                            ' This also runs for a counter mismatch, so
                            ' the list can hold those orders beside the error.
                            If GSo IsNot Nothing Then Call Resp.SalesOrders.Add(GSo)
                        End If
                    Next
                End If
            End Using
        End If
    End Using

    sw.Stop()
    ' The token is masked here as in the other methods; the order count is not logged.
    Call LogMsg(LogLevel.Info, "{0}(AuthToken:{1}) - Elapsed Time: {2}", ClntAddr, "***", sw.ElapsedMilliseconds.ToString)
    ' Stamped on every path, including authentication failures.
    Resp.CurrentTime = Date.Now
    Return Resp

End Function

End Class
