' Adds a quantity of one shipment item to a cart, and records the cart's location, as one database
' transaction. The caller's auth token is first resolved to a station. The method then checks the
' quantity available at the pick source, adjusts the picked stock, restocks the item against the
' cart, writes an activity record and records or moves the cart's pallet location. Every step uses
' one command bound to one transaction. Each step runs only while the shared response holds no
' error, and an error set by a step leads to a rollback instead of a commit.
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports System.Data.SqlClient

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

    ''' <summary>
    ''' Add items to a cart.
    ''' </summary>
    ''' <param name="AuthToken">Valid user auth token.</param>
    ''' <param name="GSI">GSI to add.</param>
    ''' <param name="CartID">ID of cart to add GSI to.</param>
    ''' <param name="QtyToAdd">Amount to add.</param>
    ''' <param name="UserID">User to track.</param>
    ''' <returns>Core Response with Core Message</returns>
    Public Function AddItemsToCart(AuthToken As String, GSI As GalaxyShipmentItem, CartID As String, UserID As String, QtyToAdd As Integer) As CoreResponse Implements ICoreService.AddItemsToCart
        ' This response object is shared by every step. Several steps replace it with the response
        ' their helper returns, so the object returned is whichever one the last step to run
        ' produced.
        Dim theCoreResponse = New CoreResponse
        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            ' The client address is used only in the timing log written after a successful run.
            Dim ClientAddress As String = GetClientAddress()
            Dim Station As StationMaster = Nothing

            Using cn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

                Dim errMsg As String = ""
                ' The whole operation, including the transaction, runs only when the connection
                ' opens. The Using block disposes the connection on every exit path.
                If OpenConnection(cn, errMsg) Then

                    Dim myCmd As SqlCommand = cn.CreateCommand()

                    Try

                        ' A Nothing result means the token matched no station. A station with
                        ' IsError set passes its own error code through, with a suffix added to
                        ' its message.
                        Station = GetStationMaster(cn, AuthToken)

                        If (Station Is Nothing) Then
                            theCoreResponse.SetError(ErrorCode.InvalidAuth, "Invalid Auth")
                            AppLogger.LogMsg(LogLevel.Trace, "Add items to cart - Invalid Auth.")
                        ElseIf (Station.IsError) Then
                            theCoreResponse.SetError(Station.ErrCode, Station.ErrMsg & " - Unable to validate authentication")
                        End If
                    Catch ex As Exception
                        ' Any exception while resolving the station is turned into an AppEx error.
                        ' Nothing is thrown to the caller, so the steps below are skipped by the
                        ' IsError checks.
                        AppLogger.LogMsg(LogLevel.Error, "Add items to cart - Unable to validate authentication. " & ex.Message)
                        theCoreResponse.SetError(ErrorCode.AppEx, "Add items to cart - Unable to validate authentication. " & ex.Message)
                    End Try


                    ' Nothing is raised and no transaction is started unless authentication
                    ' succeeded, so Station is never Nothing past this point.
                    If (Not theCoreResponse.IsError) Then

                        'Start a transaction 
                        RaiseEvent ClientTransactionReceived(Station, "BEGIN_TRANSACTION")
                        ' The same name "BEGIN_TRANSACTION" is used for the raised event, for this
                        ' SQL transaction and for the TransactionType of the activity record
                        ' written later.
                        Dim tx As SqlTransaction = cn.BeginTransaction("BEGIN_TRANSACTION")

                        ' Every helper below receives myCmd rather than the connection. Binding
                        ' the transaction here is what makes their reads and writes part of it.
                        ' SqlClient rejects commands run on a connection with a pending local
                        ' transaction unless that transaction is set on them.
                        myCmd.Transaction = tx

                        If (Not theCoreResponse.IsError) Then
                            Dim ims_cm As IMSQtyResponse = New IMSQtyResponse
                            Try
                                AppLogger.LogMsg(LogLevel.Trace, "Adding GSI to cart. Calling GetIMSItemQty")
                                ' Only the available quantity is compared, and equality passes.
                                ' For example, 7 available with 7 asked continues, while 5
                                ' available with 7 asked sets CartExhausted. No stock has been
                                ' changed yet at this point.
                                ims_cm = GetAvailableQty(myCmd, GSI)
                                If (ims_cm.IsError) Then
                                    theCoreResponse.SetError(ims_cm.ErrCode, ims_cm.ErrMsg)
                                    AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to get IMS Item Qty for: [{0}], Qty Picked: [{1}], Picked From Slot Loc: [{2}]", GSI.ItemID, GSI.QtyPicked, GSI.PickedFromSlotLocation))
                                ElseIf (ims_cm.AvailableQty < QtyToAdd) Then
                                    theCoreResponse.SetError(ErrorCode.CartExhausted, String.Format("Available QTY: [{0}] in Pick Source for Item [{1}] is less than asked quantity: [{2}] in Location: [{3}]",
                                     ims_cm.AvailableQty, GSI.ItemID, QtyToAdd, GSI.PickedFromSlotLocation))
                                    AppLogger.LogMsg(LogLevel.Error, String.Format("Available QTY: [{0}] in Pick Source for Item [{1}] is less than asked quantity: [{2}] in Location: [{3}]",
                                     ims_cm.AvailableQty, GSI.ItemID, QtyToAdd, GSI.PickedFromSlotLocation))
                                End If

                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Add items to cart - Unable to check IMS qty. " & ex.Message)
                                theCoreResponse.SetError(ErrorCode.GetIMSQtyFailed, "Add items to cart - Unable to check IMS qty. " & ex.Message)
                            End Try
                        End If


                        If (Not theCoreResponse.IsError) Then
                            Try
                                AppLogger.LogMsg(LogLevel.Trace, "Adding GSI to cart. Before calling VerifyAndUpdatePickTable")
                                ' The helper's response replaces the shared one, so its error code
                                ' and message are what the caller sees if it fails.
                                theCoreResponse = AdjustPickedStock(myCmd, GSI, QtyToAdd)
                                If (theCoreResponse.IsError) Then
                                    AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to Verify And Update pick table for Item [{0}], Qty Picked [{1}], Picked From Slot Loc: [{2}]", GSI.ItemID, QtyToAdd, GSI.PickedFromSlotLocation) & theCoreResponse.ErrMsg)
                                End If
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Add items to cart - Unable to verify and update pick qty table. " & ex.Message)
                                theCoreResponse.SetError(ErrorCode.UpdateIMSQtyFailed, "Add items to cart - Unable to verify and update pick qty table. " & ex.Message)
                                ' Returning here leaves the method without reaching the commit and
                                ' rollback block. It also skips the timing log and the CurrentTime
                                ' stamp. Disposing the connection through Using ends the open
                                ' transaction without committing it.
                                Return theCoreResponse
                            End Try
                        End If


                        If (Not theCoreResponse.IsError) Then
                            Try
                                AppLogger.LogMsg(LogLevel.Trace, "Adding GSI to cart. Before calling UpdateIMSResultsWithPickTable. Qty to add: " & QtyToAdd.ToString & " loc: " & GSI.PickedFromSlotLocation)
                                ' This step needs CartID, which has not been validated yet. A
                                ' blank cart ID is only rejected by the activity-record step that
                                ' follows.
                                theCoreResponse = RestockPickedItem(myCmd, GSI, CartID, QtyToAdd)
                                If (theCoreResponse.IsError) Then
                                    AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to update ims results with pick table for Item [{0}], CartID Id [{1}]", GSI.ItemID, CartID) & theCoreResponse.ErrMsg)
                                End If
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Add items to cart - Unable to update ims results with pick table. " & ex.Message)
                                theCoreResponse.SetError(ErrorCode.UpdateIMSResultsFailed, "Add items to cart - Unable to update ims results with pick table. " & ex.Message)
                                ' As with the stock adjustment above, this exits directly rather
                                ' than through the explicit rollback.
                                Return theCoreResponse
                            End Try
                        End If

                        If (Not theCoreResponse.IsError) Then
                            Try

                                ' A null, empty or whitespace-only cart ID fails here. That
                                ' failure makes the stock changes from the previous two steps roll
                                ' back.
                                If (Not String.IsNullOrWhiteSpace(CartID)) Then
                                    AppLogger.LogMsg(LogLevel.Trace, "Inserting IMS ACTIVITY for Cart ID")
                                    Dim imsR As IMSActivityRecord = New IMSActivityRecord
                                    imsR.Activity = COL_PALLET_TO_LOCATION
                                    imsR.ItemID = GSI.ItemID
                                    imsR.PalletID = CartID
                                    imsR.Quantity = QtyToAdd
                                    imsR.BINLocation = GSI.PickedFromSlotLocation
                                    imsR.Comment = String.Format("Add[{0}] items from Item ID [{1}] to Cart [{2}] in Pick Source [{3}]", QtyToAdd.ToString, GSI.ItemID, CartID, GSI.PickedFromSlotLocation)
                                    imsR.TransactionType = "BEGIN_TRANSACTION"
                                    imsR.Timestamp = DateTime.Now
                                    imsR.User = UserID
                                    ' Quantity, item and bin come from the same values used for
                                    ' the stock steps, so the activity log matches what was moved.
                                    theCoreResponse = InsertActivityRecord(myCmd, imsR)
                                    If (theCoreResponse.IsError) Then
                                        ' The helper's own error code and message are overwritten
                                        ' with a generic ClientUpdateDBFailed that names only the
                                        ' cart ID.
                                        theCoreResponse.SetError(ErrorCode.ClientUpdateDBFailed, String.Format("Unable to insert item for Cart ID [{0}] in IMS", CartID))
                                        AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to insert item for Cart ID [{0}] in IMS", CartID))
                                    End If
                                Else
                                    theCoreResponse.SetError(ErrorCode.ClientUpdateDBFailed, "Unable to insert item with CartID not provided/ Null, in IMS")
                                    AppLogger.LogMsg(LogLevel.Error, "Unable to insert item with CartID not provided/ Null, in IMS")
                                End If
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Unable to update/ insert pallet qty in IMS. " & ex.Message)
                                theCoreResponse.SetError(ErrorCode.ClientUpdateDBFailed, "Unable to update/ insert pallet qty in IMS. " & ex.Message)
                            End Try
                        End If

                        If (Not theCoreResponse.IsError) Then
                            Try
                                AppLogger.LogMsg(LogLevel.Trace, "Inserting IMS pallet location for Cart ID")
                                ' pl is an empty object that FindLatestPalletLocation is given to
                                ' fill with the cart's most recent location. loc describes the new
                                ' location record.
                                Dim pl As PalletLocation = New PalletLocation
                                Dim loc As PalletLocation = New PalletLocation
                                loc.PalletID = CartID
                                ' FromLocation stays empty only on the insert path below. On the
                                ' move path it is replaced with the cart's previous ToLocation.
                                loc.FromLocation = ""
                                loc.ToLocation = GSI.PickedFromSlotLocation
                                ' The cart's new location is the slot the item was picked from,
                                ' recorded in the ready-for-shipping state.
                                loc.State = COL_PalletLocationStateReadyForShipping
                                loc.User = UserID
                                loc.TimeStamp = DateTime.Now
                                'Find cartid loc from pallet location table
                                If (pl IsNot Nothing AndAlso CartID IsNot Nothing) Then
                                    theCoreResponse = FindLatestPalletLocation(myCmd, pl, CartID)
                                Else
                                    theCoreResponse.SetError(ErrorCode.InvalidLocationCode, "Pallet Location not found in IMS database")
                                    AppLogger.LogMsg(LogLevel.Error, "Pallet Location not found in IMS database")
                                End If

                                If (Not theCoreResponse.IsError) Then
                                    'Was cart already in ims and a location found:
                                    If pl IsNot Nothing Then
                                        ' Chaining the previous ToLocation into FromLocation makes
                                        ' the move record run from the cart's last known slot to
                                        ' the current pick slot. For example, a cart last at A1
                                        ' that receives an item picked from B2 is recorded as
                                        ' moving A1 to B2.
                                        loc.FromLocation = pl.ToLocation
                                        AppLogger.LogMsg(LogLevel.Trace, "Pallet Location Found, Updating Pallet Location")
                                        'If yes, move the cart from its last location.
                                        theCoreResponse = RunPalletMove(myCmd, loc)
                                        If (theCoreResponse.IsError) Then
                                            theCoreResponse.SetError(ErrorCode.InvalidLocationCode, theCoreResponse.ErrMsg)
                                            AppLogger.LogMsg(LogLevel.Error, "Unable to update IMS pallet location. " & theCoreResponse.ErrMsg)
                                        End If
                                    Else
                                        AppLogger.LogMsg(LogLevel.Trace, "Pallet Location Not Found, Updating Pallet Location")
                                        'if not, insert the CARTID in location table with
                                        'no from bin
                                        theCoreResponse = ExecutePalletMove(myCmd, loc, False)
                                        If (theCoreResponse.IsError) Then
                                            theCoreResponse.SetError(ErrorCode.InvalidLocationCode, theCoreResponse.ErrMsg)
                                            AppLogger.LogMsg(LogLevel.Error, "Unable to update IMS pallet location. " & theCoreResponse.ErrMsg)
                                        End If
                                    End If
                                Else
                                    ' A lookup failure is rewrapped as InvalidLocationCode,
                                    ' keeping the helper's message after the prefix.
                                    theCoreResponse.SetError(ErrorCode.InvalidLocationCode, "Insert into IMS failed due to error: " & theCoreResponse.ErrMsg)
                                    AppLogger.LogMsg(LogLevel.Error, "Insert into IMS failed due to error: " & theCoreResponse.ErrMsg)
                                End If
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Unable to update/ insert pallet location in ims pallet location table. " & ex.Message)
                                theCoreResponse.SetError(ErrorCode.InvalidLocationCode, "Unable to update/ insert pallet location in ims pallet location table. " & ex.Message)
                            End Try
                        End If


                        'Commit the transaction
                        If (Not theCoreResponse.IsError) Then
                            Try
                                ' Commit is reached only when every step above left the response
                                ' free of errors.
                                tx.Commit()
                                AppLogger.LogMsg(LogLevel.Trace, "Finished transaction. Commiting.")
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, "GA:789 - Exception in AddItemsToCart(), Error: {0}", ex.Message)

                                Try
                                    ' The error is recorded before the rollback is attempted. The
                                    ' caller therefore sees the commit failure even if the
                                    ' rollback also throws, which is only logged.
                                    theCoreResponse.SetError(ErrorCode.Unknown, "Could not commit the Transaction. " & ex.Message)
                                    tx.Rollback()
                                Catch ex2 As Exception
                                    AppLogger.LogMsg(LogLevel.Error, "Rollback failed {0}", ex2.Message)
                                End Try
                            End Try
                        Else
                            Try
                                AppLogger.LogMsg(LogLevel.Trace, "Transaction Faild. Rollback.")
                                ' Any error set by a step ends here, undoing the stock, restock,
                                ' activity and location writes made through myCmd.
                                tx.Rollback()
                            Catch ex2 As Exception
                                AppLogger.LogMsg(LogLevel.Error, "Rollback failed {0}", ex2.Message)
                                ' A failed rollback replaces the step's original error code and
                                ' message with Unknown. The original message survives only in the
                                ' earlier log entries.
                                theCoreResponse.SetError(ErrorCode.Unknown, "Could not Rollback the Transaction. " & ex2.Message)
                            End Try
                        End If
                    End If
                End If

            End Using

            sw.Stop()
            ' Timing is logged only on success, as comma-separated fields: time, a fixed marker,
            ' client address and elapsed milliseconds.
            If Not theCoreResponse.IsError Then AppLogger.LogMsg(LogLevel.Trace, "{0},{1},{2},{3}", DateTime.Now.ToString, "[hidden]", ClientAddress, sw.ElapsedMilliseconds.ToString)
            ' The timestamp is set on whichever response object the last step left in place,
            ' whether or not it carries an error.
            theCoreResponse.CurrentTime = DateTime.Now
            Return theCoreResponse
        Catch ex As Exception
            ' This catches failures outside the step-level handlers, such as building the
            ' connection string or opening the connection. It reports them as AppEx, and no
            ' transaction has been committed in that case.
            AppLogger.LogMsg(LogLevel.Error, "Error in AddItemsToCart: {0}", ex.Message)
            theCoreResponse.SetError(ErrorCode.AppEx, "Error in AddItemsToCart: " & ex.Message)
            Return theCoreResponse
        End Try
    End Function

End Class
