' Checks that a packing station may open the shipment identified by ShipKey, and if so opens it
' for packing. It validates the station token, then loads the shipment's carts, the shipment and
' its Galaxy sales order, and the matching Sage order, in that order. Each step runs only while
' ordRSP holds no error, so the first failure decides the response. If Sage's update counter no
' longer matches Galaxy's, the order is released back to in-process in its own transaction and
' RecordChanged is returned. Otherwise the Galaxy and Sage line items are merged, and the shipment
' status and a locked order are saved together in one transaction on the same Galaxy connection.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Discovery
Imports System.Threading
Imports LogicNP.CryptoLicensing
Imports RenleTro.Comm.Email
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports Westwind.Utilities
Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

    ''' <summary>
    ''' Returns ordRSP with the error from the first failed step; Order is assigned once all checks
    ''' pass, even if the final save fails, but carts are added only after that save commits.
    ''' </summary>
    Public Function OpenSalesOrderForPacking(AuthToken As String, ShipKey As Integer) As GalaxyOrderResponse Implements ICoreService.OpenSalesOrderForPacking
        ''********************************************
        ''Check the validity of the order.
        ''Move the focus item of the order from inprocess/open to inprocess/inprocess.
        ''Retrieve the associated SO from Sage 
        ''Lock the order in Galaxy DB

        Dim TimerWatch As Stopwatch = Stopwatch.StartNew()
        ' Captured before any work so the closing timing log names the caller on every path.
        Dim LoggingIdentity As String = GetClientAddress()

        ' Starts as an error so that a failed connection or station lookup never leaves a cleared
        ' response; only a successful station lookup clears it.
        Dim ordRSP As New GalaxyOrderResponse(ErrorCode.Unknown, "The request has not been processed.")
        Dim station As StationMaster = Nothing
        Dim bResult As Boolean = False
        Using dbc As New System.Data.SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim ConnErrMsg As String = ""
            If OpenConnection(dbc, ConnErrMsg) = False Then
                ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_Connection))
            Else
                ' On failure the station's ErrCode and ErrMsg become the response error.
                If TryGetStationOnConnection(dbc, AuthToken, station) Then
                    ' The event is raised only for stations that pass the token check.
                    RaiseEvent ClientTransactionReceived(station, "OpenSalesOrderForPacking")
                    ordRSP.ClearError()
                Else
                    ordRSP.SetError(station.ErrCode, station.ErrMsg)
                End If
            End If

            Dim CartList As New List(Of GalaxyCart)

            If ordRSP.IsError = False Then
                ' A False return means the query failed, while a successful query that finds
                ' nothing is reported separately; for example, ShipKey 42 with no carts gives
                ' NoCartsFound with 42 in the message.
                If LoadCartsByShipKey(dbc, ShipKey, CartList) = False Then
                    ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_GetShipmentCart))
                ElseIf CartList.Count = 0 Then
                    ordRSP.SetError(ErrorCode.NoCartsFound, String.Format(AppErrStr(ret_ShipmentHasNoCart), ShipKey))
                End If
            End If

            Dim sShipment As DBGalaxyShipment = Nothing
            If ordRSP.IsError = False Then
                ' As with carts, False means a query failure and a Nothing shipment means no such
                ' record.
                If LoadShipmentByKey(dbc, ShipKey, sShipment) = False Then
                    ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_Shipment_Detailed))
                ElseIf sShipment Is Nothing Then
                    ordRSP.SetError(ErrorCode.RecordNotFound, String.Format(AppErrStr(ret_InvalidShipment), ShipKey))
                End If
            End If

            Dim gSO As DBGalaxyOrder = Nothing
            If ordRSP.IsError = False Then
                ' The shipment's SOKey is passed as a string to find the Galaxy order.
                If SelectSalesOrderByID(dbc, CStr(sShipment.SOKey), gSO) = False Then
                    ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_GalaxySO_SQLProblem))
                ElseIf gSO Is Nothing Then
                    ordRSP.SetError(ErrorCode.RecordNotFound, String.Format(AppErrStr(ret_GalaxySO_Missing), sShipment.SOKey))
                ElseIf gSO.SalesOrder.Status = SalesOrderStatus.Archived Then
                    AppLogger.LogMsg(LogLevel.Warning, "{0} has already been archived and will not be released to {1}.", gSO.SalesOrder.TranNo, station.Name)
                    ordRSP.SetError(ErrorCode.InvalidStatus, String.Format(AppErrStr(ret_GalaxySO_WrongStatus), gSO.SalesOrder.Formatted_SalesOrderNo))
                ElseIf gSO.SalesOrder.LockedReason <> ShipmentStatus.StagedForPacking Then
                    AppLogger.LogMsg(LogLevel.Warning, "{0} has not yet been completed and will not be released to {1}. Current state={2}", gSO.SalesOrder.TranNo, station.Name, gSO.SalesOrder.LockedReason)
                    ordRSP.SetError(ErrorCode.InvalidStatus, String.Format(AppErrStr(ret_GalaxySO_NotStagedForPacking), gSO.SalesOrder.Formatted_SalesOrderNo))
                End If
            End If

            ''Retrieve the Sage SO.
            Dim sageSO As SageOrder = Nothing
            If ordRSP.IsError = False Then

                ' The Sage connection is opened only after every Galaxy check passes, and the
                ' Using block disposes of it before any Galaxy transaction starts, including when
                ' a GoTo leaves the block.
                Using dbc_Sage As New System.Data.SqlClient.SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                    ConnErrMsg = ""
                    If OpenConnection(dbc_Sage, ConnErrMsg) = False Then
                        ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_Connection))
                        GoTo BeforeDBTransaction
                    End If
                    ' The Sage order is looked up by the Galaxy order's TranNo.
                    If TryLoadSageOrder(dbc_Sage, gSO.SalesOrder.TranNo, sageSO) = False Then
                        ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_SageSO_Problem))
                        GoTo BeforeDBTransaction
                    Else
                        If sageSO Is Nothing Then
                            ordRSP.SetError(ErrorCode.RecordNotFound, String.Format(AppErrStr(ret_SageSO_Missing), gSO.SalesOrder.Formatted_SalesOrderNo))
                            GoTo BeforeDBTransaction
                        Else
                            ' The return value is not checked, so the open continues even if
                            ' loading codes fails; ExtComments from here is later copied into the
                            ' response.
                            TryLoadCodes(dbc_Sage, sageSO.SalesOrder.SOKey, sageSO.SalesOrder.ExtComments)
                        End If
                    End If
                End Using
            Else
                GoTo BeforeDBTransaction
            End If
BeforeDBTransaction:

            If ordRSP.IsError = False Then

                ''Check to see that SageSO.UpdateCounter is the same as the GalaxyDB.SageUpdateCounter
                If sageSO.SalesOrder.UpdateCounter <> gSO.SalesOrder.SOUpdateCounter Then
                    ' Differing counters mean the Sage order changed after Galaxy recorded it, for
                    ' example Sage at 7 and Galaxy at 6; the response keeps RecordChanged even if
                    ' the release below commits.
                    ordRSP.SetError(ErrorCode.RecordChanged, String.Format(AppErrStr(ret_SageSO_OrderUpdated), gSO.SalesOrder.Formatted_SalesOrderNo))
                    AppLogger.LogMsg(LogLevel.Warning, "Order {0} has changed since we read it last. The user will need to check things on Sage.", gSO.SalesOrder.TranNo)

                    ' This transaction releases the staged order instead of opening it.
                    Dim SqlTranRelease As System.Data.SqlClient.SqlTransaction = dbc.BeginTransaction("OpenSalesOrder")
                    Using SqlCmd As SqlCommand = dbc.CreateCommand()
                        SqlCmd.Transaction = SqlTranRelease
                        ''Update the QtyPicked based on the sum of the shipments.
                        Dim DeltaQty As Double
                        ' Once any update fails, the remaining items are still looped over but no
                        ' longer written.
                        bResult = True
                        For Each shipItem As DBGalaxyShipmentItem In sShipment.Items
                            ' For example, if the order line shows 10 picked and this shipment
                            ' holds 4, DeltaQty is 6, which is passed as a QtyPicked update for
                            ' that line.
                            DeltaQty = gSO.GetItem(shipItem.LineItemKey).QtyPicked - _
                                shipItem.QtyPicked
                            If bResult = True Then
                                bResult = ExecuteLineItemUpdate(SqlCmd, shipItem.LineItemKey, _
                                                                DeltaQty, GalaxyLineItemUpdateType.QtyPicked)
                            End If
                        Next

                        If bResult = True Then
                            bResult = UpdateShipmentAndShipItem(SqlCmd, sShipment.ShipKey)
                        End If

                        ' These fields change in memory whether or not the updates above
                        ' succeeded; they are written only through InsertSalesOrder.
                        gSO.SalesOrder.Locked = False
                        gSO.SalesOrder.LockedBy = Nothing

                        ' With InsertMode as its lock reason, the order fails the StagedForPacking
                        ' check on any later open until it is staged again.
                        gSO.SalesOrder.LockedReason = ShipmentStatus.InsertMode


                        gSO.SalesOrder.Status = SalesOrderStatus.InProcess

                        If bResult = True Then
                            bResult = InsertSalesOrder(SqlCmd, gSO.SalesOrder)
                        End If
                    End Using
                    If bResult = True Then
                        Try
                            SqlTranRelease.Commit()
                            ' The jump skips building the response, so a successful release still
                            ' returns the RecordChanged error set earlier.
                            GoTo EarlyExit
                        Catch exDB As Exception
                            ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_SalesOrder_Problems))
                            AppLogger.LogMsg(LogLevel.Error, "Database error while updating sales orders tied to shipment: {0}", exDB.Message)
                            Try
                                bResult = False
                                SqlTranRelease.Rollback()
                            Catch exDBTran As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Error while rolling back transaction : {0}", exDBTran.Message)
                            End Try
                            GoTo EarlyExit
                        End Try
                    Else
                        ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_SalesOrder_Problems))

                        Try
                            SqlTranRelease.Rollback()
                        Catch exDBTran As Exception
                            AppLogger.LogMsg(LogLevel.Error, "Error while rolling back transaction : {0}", exDBTran.Message)
                        End Try
                        GoTo EarlyExit
                    End If
                End If

                ''****************************************************************************
                ''Everything checks out, to we'll collect data to return back to the Screen.
                ''Here's our final SO.
                ordRSP.Order = New GalaxyOrder()
                ' From here the response is built from the Galaxy order, with Sage's ExtComments
                ' replacing the Galaxy value.
                ordRSP.Order.SalesOrder = gSO.SalesOrder
                ordRSP.Order.SalesOrder.ExtComments = sageSO.SalesOrder.ExtComments
                ''Pull in the shipment for the BX screen.
                ordRSP.Order.Shipment = New GalaxyShipment(sShipment)
                ' Each Galaxy line item is attached to the shipment before the Sage items, which
                ' are matched against the Galaxy lines.
                For Each iteml As GalaxyItem In gSO.ItemList
                    ordRSP.Order.Shipment.SetLineItem(iteml)
                Next

                For Each itemS As SageItem In sageSO.ItemList
                    ' A Sage line that has no Galaxy line is logged without condition and skipped
                    ' rather than treated as an error.
                    If gSO.ContainsLineItemKey(itemS.SOLineDistKey) = False Then
                        AppLogger.LogMsgUncond(LogLevel.Diagnostic, "Failed CONSISTENCY CHECK. Sage SO {0} contains line-item {1} which does not appear in the corresponding Galaxy SO.", gSO.SalesOrder.TranNo, itemS.ItemID)
                    Else
                        ordRSP.Order.Shipment.SetSageItem(itemS)
                    End If
                Next
                ' The locked state, station name and OpenForPacking are set before saving, so the
                ' stored order carries them.
                ordRSP.Order.SalesOrder.Locked = True
                ordRSP.Order.SalesOrder.LockedBy = station.Name
                ordRSP.Order.SalesOrder.LockedReason = ShipmentStatus.OpenForPacking
                ordRSP.Order.SalesOrder.Status = SalesOrderStatus.Processing

                ordRSP.Order.Shipment.Status = ShipmentStatus.OpenForPacking
                ''Everything checks out, so we'll commit the SO change and the shipment change in the DB.
                ''This blocks the update on the SO for next time.
                Dim SqlTran As System.Data.SqlClient.SqlTransaction = dbc.BeginTransaction("OpenSalesOrder")
                Using SqlCmd As SqlCommand = dbc.CreateCommand()
                    SqlCmd.Transaction = SqlTran
                    ' The shipment status is saved first, and the order is inserted only if that
                    ' succeeds, so both land in one transaction or neither does.
                    bResult = UpdateShipmentStatus(SqlCmd, ordRSP.Order.Shipment)
                    If bResult = True Then
                        bResult = InsertSalesOrder(SqlCmd, ordRSP.Order.SalesOrder)
                    End If
                End Using
                If bResult = True Then
                    Try
                        SqlTran.Commit()
                        ' The error is cleared and the carts are attached only after the commit
                        ' succeeds.
                        ordRSP.ClearError()
                        ordRSP.Order.CartList.AddRange(CartList)
                    Catch exDB As Exception
                        ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_Shipment_Problems))

                        AppLogger.LogMsg(LogLevel.Error, "Database error while updating shipment status tied to shipment: {0}", exDB.Message)
                        Try
                            bResult = False
                            ' A failed commit is followed by a rollback; any error from the
                            ' rollback is only logged.
                            SqlTran.Rollback() ''Just in case.
                        Catch exDBTran As Exception
                            AppLogger.LogMsg(LogLevel.Error, "Error while rolling back transaction : {0}", exDBTran.Message)
                        End Try
                    End Try
                Else
                    ordRSP.SetError(ErrorCode.SQLError, AppErrStr(ret_SQLError_Shipment_Problems))

                    Try
                        ' Here the commit was never attempted, so the rollback discards whatever
                        ' part of the status and order writes did succeed.
                        SqlTran.Rollback() ''Just in case.
                    Catch exDBTran As Exception
                        AppLogger.LogMsg(LogLevel.Error, "Error while rolling back transaction : {0}", exDBTran.Message)
                    End Try
                End If
            End If
EarlyExit:
        End Using
        ' Timing is logged on every path, including early exits through EarlyExit.
        TimerWatch.Stop()
        AppLogger.LogMsg(LogLevel.Diagnostic, "{0} OpenSalesOrderForPacking for ShipKey={1} {2} milliseconds", LoggingIdentity, ShipKey, TimerWatch.ElapsedMilliseconds.ToString())
        ' Every response, successful or not, is stamped with the server's local time.
        ordRSP.CurrentTime = DateTime.Now
        Return ordRSP
    End Function
End Class
