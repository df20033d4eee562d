' Data-access helpers for order lines, shipments, shipping detail, activity records and slot
' stock, each built around one or more stored-procedure calls. Results come back as a Boolean or
' as a CoreResponse or IMSQtyResponse error state, and errors inside the Try blocks are caught
' rather than rethrown. Ten of the helpers work on the caller's SqlCommand, so they run on
' whatever connection and transaction it carries. They clear its parameters first and set
' CommandType back to Text in a Finally block so the caller can keep using it. ApplyLineItemUpdate
' and ReadAvailableQty build their own commands from a connection instead. AdjustPickedStock
' records picked quantity against a shipping order, and RestockPickedItem puts returned quantity
' back by reading the current count, adding to it, and then updating or inserting.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService


    ''' <summary>
    ''' Runs ExecuteLineItemUpdate on a fresh command from the given connection, disposed by the
    ''' Using block, so the caller needs no command of its own; the Boolean is passed straight
    ''' through.
    ''' </summary>
    Private Function ApplyLineItemUpdate(ByVal sqlConn As SqlConnection,
                                         ByVal LineItemId As Integer,
                                         ByVal Qty As Double,
                                         ByVal UpdateType As GalaxyLineItemUpdateType) As Boolean
        Using cmd As SqlCommand = sqlConn.CreateCommand()
            Return ExecuteLineItemUpdate(cmd, LineItemId, Qty, UpdateType)
        End Using
    End Function



    ''' <summary>
    ''' Gives a cancelled pick's shipment back to its sales order, on the caller's command (and so
    ''' its transaction).
    ''' </summary>
    Private Function ReturnGalaxyShipmentToSO(ByVal sqlCmd As SqlCommand, ByVal ShipKey As Integer) As Boolean
        Return ExecuteShipmentProcedure(sqlCmd, "apispReturnGalaxyShipmentToSO", ShipKey)
    End Function

    ''' <summary>
    ''' Clears the picked quantities of a shipment and its items when its order is opened again.
    ''' </summary>
    Private Function UpdateShipmentAndShipItem(ByVal sqlCmd As SqlCommand, ByVal ShipKey As Integer) As Boolean
        Return ExecuteShipmentProcedure(sqlCmd, "apispResetGalaxyShipmentPicked", ShipKey)
    End Function

    ''' <summary>
    ''' Shared body of the two shipment wrappers above: runs the named procedure with the shipment
    ''' key and counts any affected row as success. Exceptions are logged with the procedure name
    ''' and turned into False.
    ''' </summary>
    Private Function ExecuteShipmentProcedure(ByVal sqlCmd As SqlCommand, ByVal ProcName As String, ByVal ShipKey As Integer) As Boolean
        Try
            sqlCmd.Parameters.Clear()
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = ProcName
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShipKey", ShipKey))
            ' Zero rows counts as failure, so a key that matches no shipment returns False just as
            ' an exception does.
            Return sqlCmd.ExecuteNonQuery() > 0
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "{0} failed for shipment {1}: {2}", ProcName, ShipKey, ex.Message)
            Return False
        Finally
            ' The command belongs to the caller and is reused for later statements, so it is put
            ' back to Text whether the call succeeded, affected no rows or threw.
            sqlCmd.CommandType = CommandType.Text
        End Try
    End Function

    ''' <summary>
    ''' Maps the update type to one of four order-line procedures and sends the line id and new
    ''' quantity. Returns True only when exactly one row changed; zero rows and more than one row
    ''' both give False.
    ''' </summary>
    Private Function ExecuteLineItemUpdate(ByVal sqlCmd As SqlCommand,
                                           ByVal LineItemId As Integer,
                                           ByVal Qty As Double,
                                           ByVal UpdateType As GalaxyLineItemUpdateType) As Boolean

        Dim result As Boolean = False

        Try
            ' Parameters are cleared before the type is checked, so even the unsupported-type path
            ' leaves the caller's command without its old parameters.
            sqlCmd.Parameters.Clear()
            Select Case UpdateType
                Case GalaxyLineItemUpdateType.QtyPicked
                    sqlCmd.CommandText = "apispUpdateGalaxyOrderLineQtyPicked"
                Case GalaxyLineItemUpdateType.QtyPacked
                    sqlCmd.CommandText = "apispUpdateGalaxyOrderLineQtyPacked"
                Case GalaxyLineItemUpdateType.QtyShipped
                    sqlCmd.CommandText = "apispUpdateGalaxyOrderLineQtyShipped"
                Case GalaxyLineItemUpdateType.QtyOrdered
                    sqlCmd.CommandText = "apispUpdateGalaxyOrderLineQtyOrdered"
                Case Else
                    ' An update type outside the four handled values sends nothing to the
                    ' database; the Finally block still runs and resets the command type.
                    Return False
            End Select

            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LineId", LineItemId))
            ' Qty goes over as a Double, so a fractional quantity reaches the procedure unchanged.
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@NewQty", Qty))

            result = (sqlCmd.ExecuteNonQuery() = 1)
        Catch ex As Exception
            result = False
            AppLogger.LogMsg(LogLevel.FATAL, "Unable to validate {0} item {1} qty {2}. Error: {3}", LineItemId, Qty, UpdateType, ex.Message)
        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Records a shipment item's pick against the shipping order. If the first procedure matches no
    ''' row, a second procedure is run for the item's slot in Reserve storage with the picked count
    ''' negated; only if that too affects no row is InvalidPickLocation returned.
    ''' </summary>
    Private Function AdjustPickedStock(ByVal sqlCmd As SqlCommand,
                                       ByVal shipmentItem As GalaxyShipmentItem,
                                       ByVal ShippingOrderID As Integer) As CoreResponse


        Dim oReturn As New CoreResponse

        Try


            sqlCmd.Parameters.Clear()
            sqlCmd.CommandText = "apispUpdateGalaxyOrderLineQtyPickedForShipping"
            sqlCmd.CommandType = CommandType.StoredProcedure

            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShippingUid", ShippingOrderID))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID, 50, False))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation, 50, False))

            ' Zero rows means no line matched this shipping order, item and slot, which sends the
            ' call into the fallback.
            If sqlCmd.ExecuteNonQuery() = 0 Then

                sqlCmd.Parameters.Clear()
                ' CommandType is still StoredProcedure from above, so only the text and parameters
                ' need replacing.
                sqlCmd.CommandText = "apispGetGalaxyItemSourceStorageDetail"


                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID, 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@StorageType", "Reserve", 50, False))

                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation, 50, False))
                ' The sign is flipped here: a pick of 5 is sent as -5.
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPicked", -shipmentItem.QtyPicked))

                If sqlCmd.ExecuteNonQuery() = 0 Then

                    oReturn.SetError(ErrorCode.InvalidPickLocation, String.Format("No storage location {2} found for item {0} & {1}.", shipmentItem.ItemID, ShippingOrderID, shipmentItem.PickedFromSlotLocation))
                    Return oReturn

                End If

            End If


            ' Both the direct update and the fallback reach this point, and the error state is
            ' cleared explicitly before returning.
            oReturn.ClearError()

            Return oReturn
        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.ERROR, String.Format("got error {0}", ex))
            ' Exceptions are reported under the same InvalidPickLocation code as a missing slot,
            ' so callers cannot tell them apart by code; the log keeps the full exception.
            oReturn.SetError(ErrorCode.InvalidPickLocation, String.Format("THIS is broken; {0}.", ex.Message))

            Return oReturn

        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try

    End Function

    ''' <summary>
    ''' Runs the shipping-detail status procedure for the shipping order, item and slot, and reports
    ''' True when at least one row changed. Exceptions are logged and give False.
    ''' </summary>
    Private Function UpdateStockAtSlot(ByVal sqlCmd As SqlCommand,
                                       ByVal itemID As String,
                                       ByVal ShippingOrderID As Integer,
                                       ByVal slotLocation As String) As Boolean

        Dim bSuccess As Boolean = False
        Try


            ' The target status appears only in this log text; the procedure itself receives just
            ' the three keys added below.
            AppLogger.LogMsg(LogLevel.DEBUG, String.Format("Updating Galaxy ShippingDetail status to 'Error' for order ID {0} with ItemID {1} on Pick Location {2}.", itemID, ShippingOrderID, slotLocation))
            sqlCmd.Parameters.Clear()

            sqlCmd.CommandText = "apispUpdateGalaxyShippingDetailStatus"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ShippingUid", ShippingOrderID))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", itemID, 50, False))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", slotLocation, 50, False))

            bSuccess = (sqlCmd.ExecuteNonQuery() > 0)

        Catch ex As Exception

            bSuccess = False
            AppLogger.LogMsg(LogLevel.ERROR, String.Format("Error while updating shipping detail. {0}", ex))

        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try

        Return bSuccess

    End Function


    ''' <summary>
    ''' Writes one IMS activity row from the record. The returned CoreResponse carries
    ''' IMSActivityRecordInsertError when the row count is anything other than one or when an
    ''' exception is thrown.
    ''' </summary>
    Private Function InsertActivityRecord(ByVal sqlCmd As SqlCommand,
                                          ByVal ims As IMSActivityRecord) As CoreResponse
        Dim oReturn As New CoreResponse
        Try
            sqlCmd.Parameters.Clear()
            sqlCmd.CommandText = "apispCreateImsActivity"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Timestamp", ims.Timestamp, False))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TransactionType", ims.TransactionType, 50, False))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Activity", ims.Activity, 50, False))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Location", ims.BINLocation, 50, True))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", ims.PalletID, 50, True))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", ims.ItemID, 50, True))
            ' Quantity is sent as its CStr text, with Integer.MaxValue as the size argument.
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Quantity", CStr(ims.Quantity), Integer.MaxValue, True))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Comment", ims.Comment, 500, True))
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@User", ims.User, 50, False))

            ' In Visual Basic True converts to -1 and False to 0, so i is -1 when exactly one row
            ' was inserted and 0 otherwise; only the 0 case sets the error.
            Dim i = CType(sqlCmd.ExecuteNonQuery() = 1, Integer)

            If i = 0 Then
                oReturn.SetError(ErrorCode.IMSActivityRecordInsertError,
                                 "Attempt to record new IMS activity failed.")
            End If

        Catch ex As Exception
            ' The exception message becomes the response's error text and nothing is logged here,
            ' so reporting is left to the caller.
            oReturn.SetError(ErrorCode.IMSActivityRecordInsertError, ex.Message)
        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try
        Return oReturn
    End Function

    ''' <summary>
    ''' Reads the available quantity for the item at its picked-from slot with its own command on
    ''' the given connection, leaving any command of the caller untouched. The response is passed
    ''' ByRef and also returned, so the caller's object is updated in place, and an error already
    ''' set on it stays unless overwritten here.
    ''' </summary>
    Private Function ReadAvailableQty(ByVal sqlConn As SqlConnection,
                                      ByVal shipmentItem As GalaxyShipmentItem,
                                      ByRef response As IMSQtyResponse) As IMSQtyResponse

        ' Starting from 0 means a missing row, a zero quantity or an exception all leave
        ' AvailableQty at 0.
        response.AvailableQty = 0
        Try
            'NOTE: Quantity at location always reflects the Reserve (Picking Area) where pickers can pick from.

            Using readQty As New SqlCommand("apispGetGalaxyQuantityForItemSlotLocation", sqlConn)
                readQty.CommandType = CommandType.StoredProcedure
                readQty.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID, 50, False))
                readQty.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation, 50, False))

                Using reader = readQty.ExecuteReader()
                    If reader.Read() Then

                        Dim qty As Integer = 0

                        ' The column goes through GetStringValue and then CInt; text that CInt
                        ' cannot convert throws, which lands in the Catch as UnexpectedError.
                        qty = CInt(SqlConnectionManager.GetStringValue(reader("QtyAvailable"), Nothing, True))
                        ' A read of 0 is not stored, but AvailableQty is already 0, so the result
                        ' is the same; any nonzero value, including a negative one, is copied.
                        If qty <> 0 Then
                            response.AvailableQty = qty
                        End If

                    Else
                        ' No row is reported as ItemNotFound with AvailableQty 0.
                        response.AvailableQty = 0
                        response.SetError(ErrorCode.ItemNotFound,
                                          "Request for available quantity (reserve/pick location) quantity for item " & shipmentItem.ItemID & " at location " & shipmentItem.PickedFromSlotLocation)
                    End If
                End Using
            End Using
        Catch ex As Exception
            response.SetError(ErrorCode.UnexpectedError, ex.Message)
            response.AvailableQty = 0
            AppLogger.LogMsg(LogLevel.ERROR, "Unexpected database error while getting quantity at slot location. {0}", ex.Message)
        End Try

        Return response

    End Function

    ''' <summary>
    ''' Same query as ReadAvailableQty, but run on the caller's command and returning a new
    ''' IMSQtyResponse. A blank item or slot is refused before any database call, and every failure,
    ''' whether no row or an exception, is reported as NoPickLocation with AvailableQty 0.
    ''' </summary>
    Private Function GetAvailableQty(ByVal sqlCmd As SqlCommand,
                                     ByVal shipmentItem As GalaxyShipmentItem) As IMSQtyResponse

        Dim oReturn As New IMSQtyResponse

        oReturn.AvailableQty = 0
        Try
            'NOTE: Quantity at location always reflects the Reserve (Picking Area) where pickers can pick from.

            If Not String.IsNullOrWhiteSpace(shipmentItem.ItemID) AndAlso
                Not String.IsNullOrWhiteSpace(shipmentItem.PickedFromSlotLocation) Then

                sqlCmd.Parameters.Clear()
                sqlCmd.CommandText = "apispGetGalaxyQuantityForItemSlotLocation"
                sqlCmd.CommandType = CommandType.StoredProcedure

                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID, 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation, 50, False))

                ' The Using block closes the reader before the command is reused; a connection
                ' cannot run another command while a reader is open unless multiple active result
                ' sets are enabled.
                Using drReader As SqlDataReader = sqlCmd.ExecuteReader

                    If drReader.Read() Then

                        Dim qty As Integer = 0

                        qty = CInt(SqlConnectionManager.GetStringValue(drReader("QtyAvailable"), Nothing, True))

                        If qty <> 0 Then
                            oReturn.AvailableQty = qty
                        End If

                    Else
                        oReturn.AvailableQty = 0
                        oReturn.SetError(ErrorCode.NoPickLocation,
                                          String.Format("Request for available quantity (reserve/pick location) quantity for item {0} at location {1} returned no items in the reserve area.", shipmentItem.ItemID, shipmentItem.PickedFromSlotLocation))
                    End If

                End Using
            Else
                oReturn.SetError(ErrorCode.NoPickLocation, "Item ID and Slot Location must be provided to check int quuantity at some place.")
            End If

        Catch ex As Exception
            oReturn.SetError(ErrorCode.NoPickLocation, ex.Message)
            oReturn.AvailableQty = 0
            AppLogger.LogMsg(LogLevel.ERROR, String.Format("Unexpected database error while getting quantity at slot location. {0}", ex.Message))
        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try

        Return oReturn

    End Function

    ''' <summary>
    ''' Lists the pallets the procedure returns for the given location as (pallet id, available
    ''' quantity, pick location) tuples. When an exception is thrown it is logged, and any tuples
    ''' read before it are returned, so an empty list can mean either no pallets or a failed query.
    ''' </summary>
    Private Function QueryItemLocations(ByVal sqlCmd As SqlCommand,
                                        ByVal shipmentItems As List(Of GalaxyShipmentItem),
                                        ByVal locationId As String) As List(Of (String, Integer, String))

        Dim result As List(Of (String, Integer, String)) = New List(Of (String, Integer, String))

        Try

            sqlCmd.Parameters.Clear()
            sqlCmd.CommandText = "apispGetGalaxyPalletListForLocationAndItem"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LocationID", locationId, 50, False))
            Dim drReader As SqlDataReader = sqlCmd.ExecuteReader()

            While drReader.Read()
                Dim palletId As String = drReader("PalletID").ToString()
                ' A null QtyAvailable becomes 0 and a null PickLoc becomes an empty string, so a
                ' row with PalletID P, null quantity and pick location L yields (P, 0, L).
                Dim qty As Integer = If(IsDBNull(drReader("QtyAvailable")), 0, Convert.ToInt32(drReader("QtyAvailable")))
                Dim pickLoc As String = If(IsDBNull(drReader("PickLoc")), String.Empty, drReader("PickLoc").ToString())

                result.Add((palletId, qty, pickLoc))

            End While

            drReader.Close()

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERROR, String.Format("Error while getting pallets for location. {0}", ex))
        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Puts a returned quantity back at the item's slot for a location. It reads the current
    ''' quantity, adds QtyPicked and writes the sum; if that update touches no row, it inserts a new
    ''' Reserve row holding only QtyPicked. A blank item or slot gives InventoryUpdateError without
    ''' touching the database.
    ''' </summary>
    Private Function RestockPickedItem(ByVal sqlCmd As SqlCommand,
                                       ByVal shipmentItem As GalaxyShipmentItem,
                                       ByVal locationid As String,
                                       ByVal QtyPicked As Integer) As CoreResponse


        Dim oReturn As New CoreResponse

        AppLogger.LogMsg(LogLevel.DEBUG, "Returning item " & shipmentItem.ItemID & " qty " & QtyPicked.ToString() & " for " & shipmentItem.PickedFromSlotLocation & " location " & locationid)

        Dim currentQty As Integer = 0

        Try

            If Not String.IsNullOrWhiteSpace(shipmentItem.ItemID) AndAlso
                Not String.IsNullOrWhiteSpace(shipmentItem.PickedFromSlotLocation) Then

                sqlCmd.Parameters.Clear()

                sqlCmd.CommandText = "apispGetGalaxyQuantityForPalletID"
                sqlCmd.CommandType = CommandType.StoredProcedure
                ' The read and the update send trimmed keys; the insert further down sends them as
                ' given.
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID.Trim(), 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation.Trim(), 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LocationID", locationid.Trim(), 50, False))
                Using drReader As SqlDataReader = sqlCmd.ExecuteReader()


                    ' No row leaves currentQty at 0, so the sum below equals the returned quantity
                    ' alone.
                    If drReader.Read() Then
                        currentQty = Convert.ToInt32(drReader("QtyAvailable"))
                    End If

                    drReader.Close()
                End Using

                ' Example: 7 on hand and 3 returned gives 10, and the update below is sent that
                ' total rather than the 3.
                Dim newQty As Integer = currentQty + QtyPicked

                AppLogger.LogMsg(LogLevel.DEBUG, String.Format("Current qty {0} plus returned qty {1} gives {2}.", currentQty, QtyPicked, newQty))
                AppLogger.LogMsg(LogLevel.DEBUG, String.Format("Updating item {0} at slot {1} location {2} to qty {3}.", shipmentItem.ItemID, shipmentItem.PickedFromSlotLocation, locationid, newQty))

                sqlCmd.Parameters.Clear()

                sqlCmd.CommandText = "apispUpdateGalaxyQuantityForItemLocation"

                ' Although named @QtyPicked, this parameter carries the new total, not the
                ' returned amount.
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPicked", newQty))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID.Trim(), 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation.Trim(), 50, False))
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LocationID", locationid.Trim(), 50, False))

                Dim rowsAffected As Integer = sqlCmd.ExecuteNonQuery()

                ' Zero rows means the update found nothing for this item, slot and location, so a
                ' row is inserted instead.
                If rowsAffected = 0 Then

                    AppLogger.LogMsg(LogLevel.DEBUG, "No stock found, adding item " & shipmentItem.ItemID & " qty " & QtyPicked.ToString() & " for " & shipmentItem.PickedFromSlotLocation & " location " & locationid)

                    sqlCmd.Parameters.Clear()

                    sqlCmd.CommandText = "apispInsertGalaxyQuantityForItemLocation"

                    sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", shipmentItem.ItemID, 50, False))
                    sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@StorageType", "Reserve", 50, False))
                    sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotLocation", shipmentItem.PickedFromSlotLocation, 50, False))
                    sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LocationID", locationid, 50, False))
                    ' The new row starts with only the returned quantity, which equals newQty
                    ' whenever no row was read above.
                    sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPicked", QtyPicked))

                    rowsAffected = sqlCmd.ExecuteNonQuery()

                    If rowsAffected = 0 Then
                        oReturn.SetError(ErrorCode.InventoryUpdateError, String.Format("Unable to return item {0} quantity {1} to location {2}.", shipmentItem.ItemID, shipmentItem.QtyPicked, locationid))
                        Return oReturn
                    End If

                Else
                    AppLogger.LogMsg(LogLevel.DEBUG, String.Format("Stock rows updated: {0}.", rowsAffected.ToString()))
                End If

            Else
                oReturn.SetError(ErrorCode.InventoryUpdateError, "Item ID and Slot Location must be provided to check int quuantity at some place.")
                Return oReturn
            End If


            ' Reached after either an update or an insert that changed at least one row.
            oReturn.ClearError()
            Return oReturn


        Catch ex As Exception

            AppLogger.LogMsg(LogLevel.ERROR, String.Format("Something went wrong with Pallet.. {0}", ex))
            ' Exceptions are logged in full and returned as InventoryUpdateError carrying the
            ' exception message.
            oReturn.SetError(ErrorCode.InventoryUpdateError, String.Format("Unable to return picked item to stock; {0}.", ex.Message))

            Return oReturn
        Finally
            sqlCmd.CommandType = CommandType.Text
        End Try


    End Function
End Class
