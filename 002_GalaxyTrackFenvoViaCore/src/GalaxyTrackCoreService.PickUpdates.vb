' Ends a picking session for an authenticated station in one of three ways: completing the pick,
' cancelling it, or backordering it. Each public function opens its own connection, resolves the
' station from the auth token, raises ClientTransactionReceivedEvent, changes the passed-in order
' objects and writes them back through shared helpers such as InsertSalesOrder. Completing and
' cancelling run all their writes on one SqlCommand bound to a named transaction, and they commit
' only when every step reports success; otherwise they roll back. Each function starts from a
' CriticalError result, so any path that never clears it reports failure, and each ends by logging
' the elapsed time and stamping CurrentTime.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.GalaxyTrackEnums
Imports RenleTro.Logger
Imports RenleTro.Emailer
Imports System.Net.Mail
Imports RenleTro.GalaxyTrack.FenvoVia.Core.Interfaces
Imports System.Threading
Imports System.Data.SqlClient
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IO
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Partial Public Class GalaxyTrackCoreService
    Implements ICoreService
#Region "Picking"
#Region "Update"

    ''' <summary>
    ''' Complete the Pick Order
    ''' </summary>
    ''' <param name="AuthToken"></param>
    ''' <param name="Order"></param>
    ''' <returns></returns>
    Public Function UpdatePickOrder(AuthToken As String, Order As GalaxyOrder) As CoreResponse Implements ICoreService.UpdatePickOrder
        Dim timer As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        ' The result starts as CriticalError and is cleared only after a successful commit, so
        ' every early exit and every failed step leaves a failure for the caller.
        Dim Results As CoreResponse = New CoreResponse(ErrorCode.CriticalError, MSG_NOERROR)
        Dim Client As StationMaster = Nothing ' Instantiated as nothing so the compiler shuts up
        ' Holds the outcome of the last write step. With an empty Order.Shipment.Items the loop
        ' never sets it, so it stays False, the transaction is rolled back and the initial
        ' CriticalError is returned.
        Dim CompletedSuccessfully = False
        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim connError As String = ""
                If OpenConnection(conn, connError) Then
                    If TryGetStationOnConnection(conn, AuthToken, Client) Then
                        ClientTransactionReceivedEvent?.Invoke(Client, ClientAddress)
                        'Set the order status, update the shipment status and keep track of the items deliever to the customer
                        Order.SalesOrder.Locked = True
                        ' These lock and status values are set only on the in-memory objects. They
                        ' reach the database through InsertSalesOrder and UpdateShipmentStatus
                        ' inside the transaction below. A rollback therefore leaves the database
                        ' as it was, but the caller's Order object keeps the new values.
                        Order.SalesOrder.LockedBy = Client.Name
                        Order.SalesOrder.LockedReason = ShipmentStatus.Inventory
                        Order.SalesOrder.Status = SalesOrderStatus.Filled
                        Order.Shipment.Status = ShipmentStatus.Inventory
                        ' The transaction must begin after the connection is open and before any
                        ' write, so that each item, sales order and shipment update commits or
                        ' rolls back as one unit.
                        Dim PickCompleteTransaction As SqlTransaction = conn.BeginTransaction("PickCompleteTransaction")
                        Using comm As SqlCommand = conn.CreateCommand()
                            ' The helpers below all receive this one command, so they run on the
                            ' transaction only because of this assignment.
                            comm.Transaction = PickCompleteTransaction
                            For Each GSI As GalaxyShipmentItem In Order.Shipment.Items
                                ' For each shipment item, the shipment item row is written first,
                                ' and only then is the line item's picked quantity set to
                                ' TotalQtyPicked.
                                CompletedSuccessfully = UpdateShipmentItem(comm, GSI)
                                'mark whats left
                                If CompletedSuccessfully = True Then
                                    CompletedSuccessfully = ExecuteLineItemUpdate(comm, GSI.LineItemKey, GSI.TotalQtyPicked, GalaxyLineItemUpdateType.QtyPicked)
                                End If
                                ' The first failing item stops the loop, so later items are never
                                ' written and the whole transaction is rolled back below.
                                If Not CompletedSuccessfully Then Exit For
                            Next
                            ' The sales order and the shipment status are written only after every
                            ' item succeeded, each step gated on the one before it.
                            If CompletedSuccessfully Then CompletedSuccessfully = InsertSalesOrder(comm, Order.SalesOrder)
                            If CompletedSuccessfully Then CompletedSuccessfully = UpdateShipmentStatus(comm, Order.Shipment)
                        End Using
                        If CompletedSuccessfully = True Then
                            Try
                                ' A commit that throws is treated like a failed step: the error is
                                ' logged and returned as DatabaseError, and a rollback is
                                ' attempted whose own failure is only logged.
                                PickCompleteTransaction.Commit()
                                Results.ClearError()
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception during Pick complete. An error occured.", ex.Message)
                                Results.SetError(ErrorCode.DatabaseError, ex.Message)
                                Try
                                    CompletedSuccessfully = False
                                    PickCompleteTransaction.Rollback()
                                Catch ex2 As Exception
                                    AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception while rolling back an error from the Pick complete transaction.", ex2.Message)
                                End Try
                            End Try
                        Else
                            Try
                                PickCompleteTransaction.Rollback()
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception while rolling back an error from the Pick complete transaction.", ex.Message)
                            End Try
                        End If
                    Else
                        ' When the token does not resolve to a station, the station's own error
                        ' code and message are returned instead of the default critical error.
                        Results.SetError(Client.ErrCode, Client.ErrMsg)
                    End If
                Else
                    Results.SetError(ErrorCode.DatabaseError, MSG_DBERROR)
                End If
            End Using
        Catch ex As Exception
            ' Any exception not handled inside, including ones from opening or disposing the
            ' connection, ends up here as ApplicationError.
            AppLogger.LogMsg(LogLevel.ApplicationCritical, "There was an exception in a place it shouldn't be with updating the pick order ", ex.Message)
            Results.SetError(ErrorCode.ApplicationError, ex.Message)
        End Try
        timer.Stop()
        ' The elapsed time is logged on every path, including failures, keyed by client address
        ' and token.
        AppLogger.LogMsg(LogLevel.ApiCallComplete, "{0} Results for: {1} Process time:{2}", ClientAddress, AuthToken, timer.ElapsedMilliseconds.ToString)
        Results.CurrentTime = Date.Now
        Return Results
    End Function

    ''' <summary>
    ''' Cancel Pick Order
    ''' </summary>
    ''' <param name="AuthToken"></param>
    ''' <param name="PickOrder"></param>
    ''' <returns></returns>
    Public Function CancelPickOrder(AuthToken As String, PickOrder As GalaxyOrder, GSIList As List(Of GalaxyShipmentItem), userName As String) As CoreResponse Implements ICoreService.CancelPickOrder
        Dim timer As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim Results As CoreResponse = New CoreResponse(ErrorCode.CriticalError, MSG_NOERROR)
        Dim Client As StationMaster = Nothing ' Instantiated as nothing so the compiler shuts up
        ' The command and transaction are declared outside the Using blocks, and the transaction
        ' is assigned only after a valid station is found.
        Dim comm As SqlCommand
        Dim CancelTransaction As SqlTransaction

        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connError As String = ""
            If OpenConnection(conn, connError) Then

                comm = conn.CreateCommand
                Using comm

                    AppLogger.LogMsg(LogLevel.ApiCallComplete, "Rolling back the cancel transaction")

                    ' If no station comes back, nothing is written and the CriticalError result
                    ' from the start is returned unchanged.
                    Client = GetStationMaster(conn, AuthToken)

                    If Client IsNot Nothing Then

                        If Client.IsError Then
                            Results.SetError(Client.ErrCode, Client.ErrMsg)
                        Else

                            ClientTransactionReceivedEvent?.Invoke(Client, ClientAddress)

                            ' From here on, every write goes through comm on this transaction. The
                            ' result is cleared at the start so that each later step can gate on
                            ' IsError and run only if all earlier steps passed.
                            CancelTransaction = conn.BeginTransaction("CancelTransaction")

                            comm.Transaction = CancelTransaction

                            Results.ClearError()

                            'Restort the GalaxyShipment SOKey back to its sales order
                            If PickOrder.Shipment.SOKey <> -1 Then
                                ' Shipments whose SOKey is -1 skip this step and count as a
                                ' success.
                                If Not ReturnGalaxyShipmentToSO(comm, PickOrder.Shipment.ShipKey) Then
                                    Results.SetError(ErrorCode.DatabaseError, "There was an error trying to return the shipment back to the sales order. ")
                                Else
                                    Results.ClearError()
                                End If
                            Else
                                Results.ClearError()
                            End If

                            'Set the SalesOrder Status back to paused.
                            If Not Results.IsError Then
                                ' A sales order already flagged as backordered goes back to
                                ' BackOrder status; any other goes back to Paused. In both cases
                                ' it is unlocked, so it can be picked again.
                                If PickOrder.SalesOrder.BackOrdered Then
                                    PickOrder.SalesOrder.Status = SalesOrderStatus.BackOrder
                                Else
                                    PickOrder.SalesOrder.Status = SalesOrderStatus.Paused
                                End If
                                PickOrder.SalesOrder.Locked = False
                                PickOrder.SalesOrder.LockedBy = Nothing
                                PickOrder.SalesOrder.LockedReason = Nothing
                                If Not InsertSalesOrder(comm, PickOrder.SalesOrder) Then
                                    Results.SetError(ErrorCode.DatabaseError, "There was a problem resetting the Sales order's status to being available for pick")
                                Else
                                    Results.ClearError()
                                End If
                            End If

                            ' Carts are processed only when the sales order reset succeeded. Each
                            ' step within a cart runs only if the result still shows no error, so
                            ' the first failure skips everything after it.
                            If PickOrder.CartList.Count > 0 And Not Results.IsError Then

                                For Each Cart As GalaxyCart In PickOrder.CartList
                                    Dim QtyReturnToItem As List(Of (String, Integer, String))

                                    If Not Results.IsError Then
                                        AppLogger.LogMsg(LogLevel.ApiCallComplete, "Retrieving the quantity to return to Gobal ATP...")
                                        'Get the shipment items for the cart
                                        QtyReturnToItem = QueryItemLocations(comm, GSIList, Cart.CartId)
                                        If QtyReturnToItem Is Nothing OrElse QtyReturnToItem.Count < 0 Then
                                            Results.SetError(ErrorCode.CartItemError, "There was a problem retrieving the items in the cart. ")
                                        Else
                                            Results.ClearError()
                                        End If
                                    End If

                                    If Not Results.IsError Then
                                        AppLogger.LogMsg(LogLevel.ApiCallComplete, "Removing the cart from the galaxy shipment...")
                                        'Remove the cart from the galaxy shipment
                                        'If the cart is not in the shipment, then fail because the update failed.
                                        If Not RemoveItemsFromTote(comm, GSIList, Cart.CartId) Then
                                            ' The items must be removed from the tote before their
                                            ' quantities go back to their bin slots below.
                                            Results.SetError(ErrorCode.CartError, "There was an error trying to remove the cart ")
                                        Else
                                            Results.ClearError()
                                        End If
                                    End If

                                    If Not Results.IsError Then
                                        'Subtract the Quantity Reserved up to the cart item quantity
                                        AppLogger.LogMsg(LogLevel.ApiCallComplete, "Removing the quantity to cart the reserved quantity")
                                        ' Each tuple gives back its quantity to its own bin. The
                                        ' first failed slot update stops the loop and marks the
                                        ' whole cancel as a GlobalATPError.
                                        For Each SCI As (ItemId As String, Qty As Integer, Bin As String) In QtyReturnToItem
                                            If Not UpdateStockAtSlot(comm, SCI.ItemId, SCI.Qty, SCI.Bin) Then
                                                Results.SetError(ErrorCode.GlobalATPError, $"There was an error trying to return the item {SCI.ItemId} back to the Global ATP.")
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If Not Results.IsError Then
                                        ' One IMS activity record is written per returned item.
                                        ' The check inside the loop skips the remaining items once
                                        ' an insert has failed.
                                        For Each Item In QtyReturnToItem
                                            If Not Results.IsError Then
                                                AppLogger.LogMsg(LogLevel.ApiCallComplete, "Creating IMS Record for returning the item to the Global ATP")
                                                Dim PickCompleteItemQtyRecord As New IMSActivityRecord
                                                'Create the IMS record for the returning inventory
                                                With PickCompleteItemQtyRecord
                                                    .Activity = "Pick Cancelled"
                                                    .ItemID = Item.Item1
                                                    ' PalletID and the comment use the cart string from
                                                    ' the whole pick order, not just the current cart.
                                                    .PalletID = PickOrder.GetCartString
                                                    .Quantity = Item.Item2
                                                    .BINLocation = Item.Item3
                                                    .Comment = $"{Item.Item2} Qty of {Item.Item1} from Cart {PickOrder.GetCartString()} Bin Location {Item.Item3} returned to Global ATP"
                                                    .TransactionType = "Import"
                                                    .Timestamp = Date.Now
                                                    .User = userName
                                                End With

                                                ' Results is replaced by the response from the
                                                ' insert. Its error state then decides whether later
                                                ' items, later carts and the final commit go ahead.
                                                Results = InsertIMSActivityRecord(comm, AuthToken, PickCompleteItemQtyRecord)

                                                If Results.IsError Then
                                                    ' The IMS failure is turned into an IMSError with a
                                                    ' message telling the operator to check quantities,
                                                    ' and it is also logged.
                                                    Results.SetError(ErrorCode.IMSError, $"There was an error creating the IMS records for returning Cart {PickOrder.GetCartString}. Check Galaxy to be sure that the Qty's are correct.")
                                                    AppLogger.LogMsg(LogLevel.ApplicationError, $"There was an error creating the IMS records for returning Cart {PickOrder.GetCartString}. Check Galaxy to be sure that the Qty's are correct.")
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If

                            ' The commit happens only when every step for every cart passed. A
                            ' commit that throws is logged, returned as DatabaseError and followed
                            ' by a rollback attempt.
                            If Not Results.IsError Then
                                Try
                                    CancelTransaction.Commit()
                                    Results.ClearError()
                                Catch ex As Exception
                                    AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception during cancel.", ex.Message)
                                    Results.SetError(ErrorCode.DatabaseError, ex.Message)
                                    Try
                                        CancelTransaction.Rollback()
                                    Catch ex2 As Exception
                                        AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception while rolling back an error from the cancel transaction.", ex2.Message)
                                    End Try
                                End Try
                            Else
                                ' Any failed step rolls back every write made since the
                                ' transaction began, including the shipment return and the sales
                                ' order reset.
                                Try
                                    AppLogger.LogMsg(LogLevel.ApiCallComplete, "Rolling back the cancel transaction")
                                    CancelTransaction.Rollback()
                                Catch ex As Exception
                                    AppLogger.LogMsg(LogLevel.ApplicationError, "There was an exception while rolling back an error from the cancel transaction.", ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End Using
            End If
        End Using

        timer.Stop()
        AppLogger.LogMsg(LogLevel.ApiCallComplete, "{0} Results for: {1} Process time:{2}", ClientAddress, AuthToken, timer.ElapsedMilliseconds.ToString)
        Results.CurrentTime = Date.Now
        Return Results
    End Function

    Public Function BackorderPickOrder(AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse Implements ICoreService.BackorderPickOrder
        Dim timer As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GetClientAddress()
        Dim Results As CoreResponse = New CoreResponse(ErrorCode.CriticalError, MSG_NOERROR)
        Dim Client As StationMaster = Nothing ' Instantiated as nothing so the compiler shuts up

        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim connError As String = ""
                If OpenConnection(conn, connError) Then
                    If TryGetStationOnConnection(conn, AuthToken, Client) Then
                        ClientTransactionReceivedEvent?.Invoke(Client, ClientAddress)
                        ' Stays True when there is no shipment to delete, so only a failed delete
                        ' stops the error from being cleared later.
                        Dim ShipmentDeleted As Boolean = True
                        If (PickOrder.Shipment.ShipKey) <> -1 Then
                            ' The shipment delete runs on the connection with no transaction, so
                            ' it stays in effect even if the sales order update below fails.
                            If Not TryDeleteShipment(conn, PickOrder.Shipment.ShipKey) Then
                                ShipmentDeleted = False
                                Results.SetError(ErrorCode.DatabaseError, "There was an error trying to return the shipment back to the sales order. ")
                            End If
                        End If
                        'Back Order the sales order
                        PickOrder.SalesOrder.BackOrdered = True
                        ' The backorder fields record which station backordered the order and
                        ' when. Clearing the lock lets the order be handled again.
                        PickOrder.SalesOrder.BackOrderedBy = Client.Name
                        PickOrder.SalesOrder.BackOrderedDate = Date.Now
                        PickOrder.SalesOrder.Status = SalesOrderStatus.BackOrder
                        PickOrder.SalesOrder.Locked = False
                        PickOrder.SalesOrder.LockedBy = Nothing
                        PickOrder.SalesOrder.LockedReason = Nothing
                        ' This command has no transaction, so the sales order insert takes effect
                        ' on its own as soon as it succeeds.
                        Using comm As SqlCommand = conn.CreateCommand()
                            If Not InsertSalesOrder(comm, PickOrder.SalesOrder) Then
                                Results.SetError(ErrorCode.DatabaseError, "There was an error Backordering the Sales Order. Check Galaxy for accuracy before rescaning.")
                            Else
                                ' This clears the error only when the shipment delete above did not
                                ' fail, so a delete error is still reported.
                                If ShipmentDeleted Then Results.ClearError()
                            End If
                        End Using
                    Else
                        ' An unresolved station returns its own error code and message, and
                        ' nothing is deleted or written.
                        Results.SetError(Client.ErrCode, Client.ErrMsg)
                    End If
                Else
                    Results.SetError(ErrorCode.DatabaseError, MSG_DBERROR)
                End If
            End Using
        Catch ex As Exception
            ' Exceptions from the delete, the insert or the connection are caught here and
            ' returned as ApplicationError.
            AppLogger.LogMsg(LogLevel.ApplicationCritical, "There was an exception in a place it shouldn't be with backordering the pick order ", ex.Message)
            Results.SetError(ErrorCode.ApplicationError, ex.Message)
        End Try
        timer.Stop()
        ' The elapsed time is logged on every path before the result is stamped with the current
        ' time and returned.
        AppLogger.LogMsg(LogLevel.ApiCallComplete, "{0} Results for: {1} Process time:{2}", ClientAddress, PickOrder, timer.ElapsedMilliseconds.ToString)
        Results.CurrentTime = Date.Now
        Return Results
    End Function

#End Region
#End Region

End Class
