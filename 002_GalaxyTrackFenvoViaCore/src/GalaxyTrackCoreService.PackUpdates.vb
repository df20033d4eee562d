' Implements the pack stage of the core service: completing a pack order, cancelling one, and
' helpers that record an IMS activity and relocate a pallet. UpdatePackOrder and CancelPackOrder
' each open their own connection, authenticate the station through GetStationMaster, raise
' ClientTransactionReceived, and send every write through one SqlCommand bound to a single
' SqlTransaction. A success flag chains the steps, so the first failing step skips the rest and
' leads to a rollback instead of a commit. After the transaction ends, UpdatePackOrder may run a
' configuration-gated posting sequence (CheckOrderLock, PostShipment, ObtainOrderLock) and send an
' email alert if it fails. Each method builds its CoreResponse starting from
' UNKNOWN_ERROR_OCCURRED.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports System.Data.SqlClient

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

    ''' <summary>
    ''' Marks the shipment packed and writes item quantities, tote removal, sales order state,
    ''' shipment status and cart deletion in one transaction. Order, its Shipment and its SalesOrder
    ''' must be non-null, because the timing log after the Try dereferences them unguarded.
    ''' </summary>
    Public Function UpdatePackOrder(AuthToken As String, Order As GalaxyOrder) As CoreResponse Implements ICoreService.UpdatePackOrder
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim sClientAddress As String = GetClientAddress()

        ' Starts as an error so that paths which never set it still report failure. For example,
        ' if GetStationMaster returns Nothing, no branch below runs and the caller gets
        ' UNKNOWN_ERROR_OCCURRED.
        Dim response As New CoreResponse(ErrorCode.UNKNOWN_ERROR_OCCURRED, GetMessageText(UNKNOWN_ERROR_OCCURRED))
        Dim oClient As StationMaster = Nothing

        ' Starts False, so an order with no shipment items never enters the loop and every later
        ' step is skipped. The transaction is then rolled back and SQL_ERROR is reported.
        Dim bCompleteSuccess As Boolean = False
        Try
            Using SqlConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim sErrMsg As String = ""
                If OpenConnection(SqlConnection, sErrMsg) Then

                    ' Auth client
                    oClient = GetStationMaster(SqlConnection, AuthToken)
                    If oClient IsNot Nothing Then
                        If oClient.IsError Then
                            response.SetError(oClient.ErrCode, oClient.ErrMsg)
                        Else
                            ' Raised before any data is written, so listeners are notified even if
                            ' the transaction later rolls back.
                            RaiseEvent ClientTransactionReceived(oClient, PackOrderTransaction)

                            ' All items have been packed
                            Order.Shipment.Status = ShipmentStatus.Packed

                            ' Every command from here to the commit uses this transaction through
                            ' SqlCmd. Work done on the raw connection after the Using block is
                            ' outside it.
                            Dim sql_tran As SqlTransaction = SqlConnection.BeginTransaction("UpdatePacked")
                            Using SqlCmd As SqlClient.SqlCommand = SqlConnection.CreateCommand()
                                ' Must be set before the first ExecuteNonQuery-style call, because
                                ' SqlClient rejects commands on a connection with a pending
                                ' transaction unless the command carries that transaction.
                                SqlCmd.Transaction = sql_tran

                                ' Each item passes through three writes in order: shipment item,
                                ' then the line item's packed total, then its shipped total. Any
                                ' failure leaves the loop, and the remaining items are not
                                ' written.
                                For Each oItem As GalaxyShipmentItem In Order.Shipment.Items
                                    ' ---- update item qty shipped first. That is the value used for packed and shipped
                                    oItem.QtyShipped = oItem.QtyPacked

                                    ' QtyShipped has just been copied from QtyPacked, so the
                                    ' shipment item row records the same packed and shipped
                                    ' amounts.
                                    bCompleteSuccess = UpdateShipmentItem(SqlCmd, oItem)

                                    If bCompleteSuccess Then
                                        ' Totals come from TotalQtyPacked and TotalQtyShipped on
                                        ' the item, not from the single quantities set above, so
                                        ' the line item receives cumulative figures.
                                        bCompleteSuccess = ExecuteLineItemUpdate(SqlCmd, oItem.LineItemKey,
                                                                                 oItem.TotalQtyPacked(),
                                                                                 GalaxyLineItemUpdateType.QtyPacked)
                                    End If

                                    If bCompleteSuccess Then
                                        bCompleteSuccess = ExecuteLineItemUpdate(SqlCmd, oItem.LineItemKey,
                                                                                 oItem.TotalQtyShipped(),
                                                                                 GalaxyLineItemUpdateType.QtyShipped)
                                    End If

                                    If Not bCompleteSuccess Then Exit For
                                Next

                                ' Update pallet location records for shipment items and new pallet locations 
                                If Not String.IsNullOrWhiteSpace(Order.GetCartString()) Then
                                    ' Removing items from the tote happens only when a cart string
                                    ' exists. With a blank cart string this step is skipped,
                                    ' bCompleteSuccess keeps its value, and only a log line is
                                    ' written.
                                    If bCompleteSuccess Then
                                        bCompleteSuccess = RemoveItemsFromTote(SqlCmd, Order.Shipment.Items, Order.GetCartString())
                                    End If
                                    ' Also fires when the item loop already failed, so the message
                                    ' can appear even though RemoveItemsFromTote was never called.
                                    If Not bCompleteSuccess Then AppLogger.LogMsg(LogLevel.WEBSERVICE, "Unable to update pallet location records for shipment items. Tote: " + Order.GetCartString())
                                Else
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "No tote number provided for pack transaction.")
                                End If

                                ' Add IMS record for this activity
                                If bCompleteSuccess Then
                                    ' The IMS activity record is written only when all item and
                                    ' tote steps succeeded. The tote identifier is used as both
                                    ' PalletID and comment.
                                    AppLogger.LogMsg(LogLevel.DEBUG, "Entry successfully updated. Inserting IMS ACTIVITY record....")

                                    Dim oActRec As New IMS.IMSActivityRecord
                                    oActRec.Activity = IMS.ON_LINE_PACK
                                    oActRec.ItemID = ""
                                    oActRec.PalletID = Order.GetCartString()
                                    oActRec.Quantity = ""

                                    oActRec.BINLocation = ""

                                    oActRec.Comment = String.Format("Tote: {0}", Order.GetCartString())
                                    oActRec.TransactionType = Galaxy_PackOrderTransaction

                                    oActRec.Timestamp = DateTime.Now
                                    oActRec.User = ""

                                    ' InsertIMSActivityRecord authenticates AuthToken again on a
                                    ' separate connection, then inserts through SqlCmd, so the row
                                    ' joins this transaction. Its result replaces response but
                                    ' does not change bCompleteSuccess, so a failed insert is only
                                    ' logged and does not stop the commit.
                                    response = InsertIMSActivityRecord(SqlCmd, AuthToken, oActRec)
                                    If response.IsError Then
                                        AppLogger.LogMsg(LogLevel.WEBSERVICE, String.Format("Error inserting IMS activity record. The insert failed and error was [{0}].", response.ErrMsg))
                                    End If
                                End If

                                ' Update sales order status
                                Order.SalesOrder.Closed = Order.Shipment.IsOrderComplete()
                                ' Sales order fields are computed even after an earlier failure,
                                ' but they reach the database only through InsertSalesOrder below.
                                ' A complete order is closed and locked by the station name.
                                ' Otherwise the order is unlocked and marked BackOrder or Partial,
                                ' depending on BackOrdered.
                                If Order.SalesOrder.Closed Then
                                    Order.SalesOrder.ClosedDate = DateTime.Now
                                    Order.SalesOrder.Locked = True
                                    Order.SalesOrder.LockedReason = ShipmentStatus.Shipped
                                    Order.SalesOrder.LockedBy = oClient.Name
                                Else
                                    Order.SalesOrder.Locked = False
                                    Order.SalesOrder.LockedBy = ""
                                    If Order.SalesOrder.BackOrdered Then
                                        Order.SalesOrder.LockedReason = ShipmentStatus.NONE
                                        Order.SalesOrder.Status = SalesOrderStatus.BackOrder
                                    Else
                                        Order.SalesOrder.LockedReason = ShipmentStatus.Shipped
                                        Order.SalesOrder.Status = SalesOrderStatus.Partial
                                    End If
                                End If

                                ' The last three writes follow the same chain: sales order, then
                                ' shipment status (now Packed), then deleting the cart record
                                ' keyed by ShipKey.
                                If bCompleteSuccess Then
                                    bCompleteSuccess = InsertSalesOrder(SqlCmd, Order.SalesOrder)
                                End If

                                If bCompleteSuccess Then
                                    bCompleteSuccess = UpdateShipmentStatus(SqlCmd, Order.Shipment)
                                End If

                                If bCompleteSuccess Then
                                    bCompleteSuccess = DeleteCartRecord(SqlCmd, Order.Shipment.ShipKey)
                                End If
                            End Using

                            ' Commit runs after the command is disposed but while the connection
                            ' is still open. ClearError discards any error left in response by the
                            ' IMS insert.
                            If bCompleteSuccess Then
                                Try
                                    sql_tran.Commit()
                                    response.ClearError()
                                Catch ex As Exception
                                    ' A failed commit sets bCompleteSuccess False, so the
                                    ' configuration-gated block below treats the pack as failed.
                                    response.SetError(ErrorCode.SQL_ERROR, GetMessageText(SQL_ERROR_TRANSACTION_FAILED))
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR COMMITTING TRANSACTION [{0}]", ex.Message)
                                    Try
                                        bCompleteSuccess = False
                                        sql_tran.Rollback()
                                    Catch exTran As Exception
                                        AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR ROLLING BACK TRANSACTION [{0}]", exTran.Message)
                                    End Try
                                End Try
                            Else
                                ' Any step that returned False ends here. The specific failure is
                                ' not in response; only the generic transaction-failed text is.
                                response.SetError(ErrorCode.SQL_ERROR, GetMessageText(SQL_ERROR_TRANSACTION_FAILED))
                                Try
                                    sql_tran.Rollback()
                                Catch exTran As Exception
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR ROLLING BACK TRANSACTION [{0}]", exTran.Message)
                                End Try
                            End If

                            ' This block runs after the transaction has been committed or rolled
                            ' back, so its failures cannot undo the pack writes. It runs even when
                            ' the pack failed, and in that case it records SAGE_SHIPPING_ERROR and
                            ' sends the alert email.
                            If App.Configuration.UseSageShipping Then
                                Dim iSONumber As Integer = 0

                                If bCompleteSuccess Then
                                    ' iSONumber starts at 0. If this step is skipped, the shipment
                                    ' object below is still built with 0.
                                    bCompleteSuccess = CheckOrderLock(iSONumber)
                                Else
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "UpdatePackOrder: Skipped GetMaxSageSOIDNumber")
                                    response.SetError(ErrorCode.SAGE_SHIPPING_ERROR, GetMessageText(SAGE_SHIPPING_ERROR_OCCURRED))
                                End If

                                ' ----- Get the SO number for this shipment from AC_SOHDR
                                Dim oShipment As New SageShipment(iSONumber, Order)
                                ' The shipment object is created even after a failure, because its
                                ' SONumber and ShipmentLines feed the alert email further down.
                                oShipment.Warehouse = App.Configuration.SageWarehouse
                                If bCompleteSuccess Then
                                    bCompleteSuccess = PostShipment(oShipment)
                                Else
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "UpdatePackOrder: Skipped SqlCmd_InsertShipmentIntoSage")
                                    response.SetError(ErrorCode.SAGE_SHIPPING_ERROR, GetMessageText(SAGE_SHIPPING_ERROR_OCCURRED))
                                End If

                                ' this is the value sage assigns to this shipment as the shipment number
                                Dim iSageShipmentNumber As Integer = 255
                                ' iSageShipmentNumber keeps its initial value unless
                                ' ObtainOrderLock changes it. That initial value is what appears
                                ' in the skip message and in the UpdateShipmentCode call when this
                                ' step does not run.
                                If bCompleteSuccess Then
                                    bCompleteSuccess = ObtainOrderLock(iSONumber, iSageShipmentNumber)
                                    AppLogger.LogMsgUncond(LogLevel.DEBUG, "UpdatePackOrder: SageShipmentNumber: [{0}] iSONumber [{1}]", iSageShipmentNumber, oShipment.SONumber)
                                    If bCompleteSuccess Then
                                        ' ClearError here makes a full posting success override
                                        ' anything set earlier in the response.
                                        response.ClearError()
                                    Else
                                        response.SetError(ErrorCode.SAGE_SHIPPING_ERROR, GetMessageText(SAGE_SHIPPING_ERROR_OCCURRED))
                                    End If
                                Else
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "UpdatePackOrder: Skipped SqlCmd_GetShipmentNumber")
                                    response.SetError(ErrorCode.SAGE_SHIPPING_ERROR, String.Format("SqlCmd_GetShipmentNumber returned FALSE. Sage Number: [{0}]", iSageShipmentNumber))
                                End If

                                ' Runs on the bare connection whether or not the earlier steps
                                ' succeeded, so the shipment row can receive the initial shipment
                                ' number and an SO number of 0. A failure is only logged.
                                If Not UpdateShipmentCode(SqlConnection, Order.Shipment.ShipKey, iSageShipmentNumber, iSONumber) Then
                                    AppLogger.LogMsgUncond(LogLevel.WEBSERVICE, String.Format("WARNING: Unable to update shipment [{0}] with sage shipment number [{1}] and SO No [{2}]", Order.Shipment.ShipKey, iSageShipmentNumber, iSONumber))
                                End If

                                ' On any failure in the pack or posting chain, an alert listing
                                ' each shipment line is logged through LogEmailAlert on the
                                ' still-open connection.
                                If Not bCompleteSuccess Then
                                    Dim sEmailSubject As String = String.Format("Insert into Sage 100 failed for Pack Order {0}", oShipment.SONumber)

                                    ' Placeholders {3} and {4} both receive vbNewLine, so the
                                    ' single line-items header ends with a line break before the
                                    ' table rows are appended.
                                    Dim sEmailBody As String = String.Format("Insert into Sage 100 failed for Pack Order {0}.  Will attempt again shortly.{4}{4}Error message:{4}    {1}: {2}{4}{4}{4}Shipment file line items: {3}", oShipment.SONumber, response.ErrCode, response.ErrMsg, vbNewLine, vbNewLine)
                                    sEmailBody += String.Format(Resources.StringTable.GetString(60950), Resources.StringTable.GetString(61012), Resources.StringTable.GetString(61012), vbNewLine)

                                    Dim Observation As EmailAlertObservation
                                    For Each oLineItem As SageShipmentLine In oShipment.ShipmentLines
                                        sEmailBody += String.Format(Resources.StringTable.GetString(61018), oLineItem.SOLineNumber, Resources.StringTable.GetString(61012),
                                                                    oLineItem.Item, Resources.StringTable.GetString(61012), oLineItem.QtyShipped, vbNewLine)
                                    Next

                                    Observation = New EmailAlertObservation(EmailAlertObservation.EmailAlertType.WebServiceNotice, sEmailSubject, sEmailBody)
                                    LogEmailAlert(SqlConnection, Observation)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Reached when OpenConnection fails; sErrMsg is not included in the response.
                    response.SetError(ErrorCode.SQL_ERROR, Resources.StringTable.GetString(61058))
                End If

            End Using

        Catch ex As Exception
            ' Any exception inside the Using, including one thrown mid-transaction, is reported as
            ' UPDATE_FAILED carrying the exception message. Execution then continues to the timing
            ' log and the normal return.
            AppLogger.LogMsg(LogLevel.SQL, "An unexpected error occurred while updating PackOrder record [{0}]", ex.Message)
            response.SetError(ErrorCode.UPDATE_FAILED, ex.Message)

        End Try

        sw.Stop()
        AppLogger.LogMsg(LogLevel.DEBUG, "[{0}] SHIPKEY [{1}] - SONAME [{2}] ({3} ms)",
                         sClientAddress, Order.Shipment.ShipKey, Order.SalesOrder.TranNo, sw.ElapsedMilliseconds.ToString())

        ' Stamped on every path that reaches here, so callers always receive the server time with
        ' the result.
        response.CurrentTime = DateTime.Now
        Return response
    End Function

    ''' <summary>
    ''' Checks AuthToken on a new connection of its own, but inserts through the caller's SqlCmd, so
    ''' the activity row is written inside whatever transaction that command carries.
    ''' </summary>
    Public Function InsertIMSActivityRecord(
        SqlCmd As SqlClient.SqlCommand,
        AuthToken As String,
        ActData As IMS.IMSActivityRecord) As CoreResponse
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim sClientAddress As String = GetClientAddress()

        Dim response As New CoreResponse(ErrorCode.UNKNOWN_ERROR_OCCURRED, GetMessageText(UNKNOWN_ERROR_OCCURRED))
        Dim oClient As StationMaster = Nothing

        ' Auth client
        Using SqlConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            ' ---- check to see if client is authenticated
            If TryGetStationOnConnection(SqlConnection, AuthToken, oClient) Then
                ' TryGetStationOnConnection decides authentication. When it returns False,
                ' oClient's error code and message become the response.
                response.ClearError()
            Else
                response.SetError(oClient.ErrCode, oClient.ErrMsg)
            End If

            ' The insert is attempted only after authentication succeeded. Its CoreResponse is
            ' returned as is.
            If Not response.IsError Then
                response = InsertActivityRecord(SqlCmd, ActData)
            End If

        End Using

        ' Return
        Return response
    End Function

    ''' <summary>
    ''' Finds a location for the destination tote and submits a pallet move for PackLoc. PackLoc is
    ''' ByRef, so the caller sees the FromLocation assigned here.
    ''' </summary>
    Friend Shared Function RelocatePallet(
       SqlCmd As SqlClient.SqlCommand,
       AuthToken As String,
       ByRef PackLoc As IMS.PalletLocation,
       sDestinationTote As String
       ) As CoreResponse
        Dim sw As Stopwatch = Stopwatch.StartNew

        Dim sClientAddress As String = GetClientAddress()
        Dim response As New CoreResponse(ErrorCode.UNKNOWN_ERROR_OCCURRED, GetMessageText(UNKNOWN_ERROR_OCCURRED))
        Dim oClient As StationMaster = Nothing
        Dim sTransType As String = String.Empty
        Dim oPackLoc As New IMS.PalletLocation

        Try
            Using SqlConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim sErrMsg As String = ""
                If OpenConnection(SqlConnection, sErrMsg) Then

                    ' Rebinds the caller's command to this method's own connection, so after the
                    ' call SqlCmd points at a connection that has been disposed.
                    SqlCmd.Connection = SqlConnection
                    ' ---- check to see if client is authenticated
                    oClient = GetStationMaster(SqlConnection, AuthToken)

                    If oClient IsNot Nothing Then
                        If oClient.IsError Then
                            response.SetError(oClient.ErrCode, oClient.ErrMsg)
                        Else
                            RaiseEvent ClientTransactionReceived(oClient, PackItemTransaction)

                            ' On success FindPalletLocation fills oPackLoc, and its ToLocation
                            ' becomes the move's source. On failure the move is still submitted
                            ' through SubmitPalletMove with False, keeping PackLoc's existing
                            ' FromLocation.
                            response = FindPalletLocation(SqlConnection, oPackLoc, sDestinationTote)
                            If Not response.IsError Then
                                PackLoc.FromLocation = oPackLoc.ToLocation
                                AppLogger.LogMsg(LogLevel.DEBUG, "Retrieved suitable pallet location from DB. Retrieving SKU information from Sage 100")
                                response = SubmitPalletMoveTimed(AuthToken, PackLoc)
                            Else
                                AppLogger.LogMsg(LogLevel.DEBUG, "Unable to find suitable pallet location from DB. Retrieving SKU information from Sage 100 anyway.")
                                response = SubmitPalletMove(AuthToken, PackLoc, False)
                            End If
                        End If
                    End If
                Else
                    ' When OpenConnection fails, the response carries SQL_ERROR with a
                    ' resource-table message.
                    response.SetError(ErrorCode.SQL_ERROR, Resources.StringTable.GetString(61714))
                End If
            End Using  ' sql conn

            sw.Stop()
            ' Logs the current time, a fixed "****" marker and the client address with the elapsed
            ' milliseconds; nothing about the pallet is logged.
            AppLogger.LogMsg(LogLevel.DEBUG, "[{0}] {1} => {2} ({3} ms)",
                             DateTime.Now.ToString(), "****", sClientAddress, sw.ElapsedMilliseconds.ToString())

            response.CurrentTime = DateTime.Now
            Return response

        Catch ex As Exception
            ' Exceptions become QUERY_FAILED. This path returns without setting CurrentTime or
            ' writing the timing log.
            response.SetError(ErrorCode.QUERY_FAILED, ex.Message)
            Return response
        End Try
    End Function


    ''' <summary>
    ''' Reverses a completed pack: the shipment goes back to Pack and the sales order is locked
    ''' again, both in one transaction. Unlike UpdatePackOrder there is no outer Try, so exceptions
    ''' other than those from Commit and Rollback reach the caller.
    ''' </summary>
    Public Function CancelPackOrder(AuthToken As String, PackOrder As GalaxyOrder) As CoreResponse Implements ICoreService.CancelPackOrder
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim sClientAddress As String = GetClientAddress()

        Dim response As New CoreResponse(ErrorCode.UNKNOWN_ERROR_OCCURRED, GetMessageText(UNKNOWN_ERROR_OCCURRED))
        Dim oClient As StationMaster = Nothing
        Dim bCompleteSuccess As Boolean = False

        Using SqlConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim sErrMsg As String = ""
            If OpenConnection(SqlConnection, sErrMsg) Then

                ' ---- check to see if client is authenticated
                oClient = GetStationMaster(SqlConnection, AuthToken)
                If oClient IsNot Nothing Then
                    If oClient.IsError Then
                        response.SetError(oClient.ErrCode, oClient.ErrMsg)
                    Else
                        RaiseEvent ClientTransactionReceived(oClient, PackOrderTransaction)

                        ' Both writes share this transaction, so a failed sales order write also
                        ' undoes the shipment status change.
                        Dim sql_tran As SqlTransaction = SqlConnection.BeginTransaction("CancelPackOrder")
                        Using SqlCmd As SqlClient.SqlCommand = SqlConnection.CreateCommand()
                            SqlCmd.Transaction = sql_tran

                            '  -- we are cancelling a previous CompletePack so we set status back to PACK
                            PackOrder.Shipment.Status = ShipmentStatus.Pack

                            bCompleteSuccess = UpdateShipmentStatus(SqlCmd, PackOrder.Shipment)

                            ' The lock fields are set on the object even when the status update
                            ' failed. They are only stored if InsertSalesOrder runs, which needs
                            ' that update to have succeeded.
                            PackOrder.SalesOrder.Locked = True
                            PackOrder.SalesOrder.LockedBy = "UPDATE_LOCKBY"
                            PackOrder.SalesOrder.LockedReason = ShipmentStatus.Pack

                            If bCompleteSuccess Then
                                bCompleteSuccess = InsertSalesOrder(SqlCmd, PackOrder.SalesOrder)
                            End If

                        End Using

                        ' Same commit pattern as UpdatePackOrder: ClearError only after a
                        ' successful commit, with a rollback attempt if Commit throws.
                        If bCompleteSuccess Then
                            ' ---- commit
                            Try
                                sql_tran.Commit()
                                response.ClearError()
                            Catch ex As Exception
                                response.SetError(ErrorCode.SQL_ERROR, GetMessageText(SQL_ERROR_TRANSACTION_FAILED))
                                AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR COMMITTING TRANSACTION [{0}]", ex.Message)
                                ' --- try to roll back
                                Try
                                    bCompleteSuccess = False
                                    sql_tran.Rollback()
                                Catch exTran As Exception
                                    AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR ROLLING BACK TRANSACTION [{0}]", exTran.Message)
                                End Try
                            End Try

                        Else
                            response.SetError(ErrorCode.SQL_ERROR, GetMessageText(SQL_ERROR_TRANSACTION_FAILED))
                            ' ---- failed so rollback
                            Try
                                sql_tran.Rollback()
                            Catch exTran As Exception
                                AppLogger.LogMsg(LogLevel.WEBSERVICE, "ERROR ROLLING BACK TRANSACTION [{0}]", exTran.Message)
                            End Try
                        End If
                    End If
                End If
            Else
                ' Reached when OpenConnection fails. The response carries SQL_ERROR and a
                ' resource-table message, and the timing log below still runs.
                response.SetError(ErrorCode.SQL_ERROR, Resources.StringTable.GetString(45770))
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.DEBUG, "[{0}] SHIPKEY [{1}] - SONAME [{2}] ({3} ms)",
                         sClientAddress, PackOrder.Shipment.ShipKey, PackOrder.SalesOrder.TranNo, sw.ElapsedMilliseconds.ToString())

        response.CurrentTime = DateTime.Now
        Return response
    End Function

End Class
