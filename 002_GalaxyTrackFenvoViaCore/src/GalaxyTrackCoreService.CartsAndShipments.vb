' Persists the picking workflow to SQL Server: marking items picked into totes, archiving and
' removing items from totes, loading and updating carts, and creating, updating and clearing
' shipments and their detail rows. Some methods take a caller-owned SqlCommand and clear its
' parameters before reusing it, so several steps can share one command and its connection. Others
' take a connection and create and dispose their own command. Every method catches exceptions,
' logs them through AppLogger and reports failure through a Boolean or a CoreResponse instead of
' rethrowing.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreService

    Implements ICoreService

    ''' <summary>
    ''' Records that an item was picked from a slot into a tote for a user, as an upsert: an update
    ''' of the user's existing picker row, then an insert if no row matched. The result is a
    ''' CoreResponse whose error is cleared on success and set with GenericSqlError on any failure.
    ''' </summary>
    Private Function PostItemPick(command As SqlCommand, item As GalaxyShipmentItem, toteId As String, userId As Integer) As CoreResponse
        Dim response As CoreResponse = New CoreResponse()
        AppLogger.LogMsg(LogLevel.Debug, "SetItemPickedToTote. " + item.ItemID + " , " + userId.ToString() + "," + item.PickedFromSlotLocation + "," + toteId)
        Try
            If Not String.IsNullOrWhiteSpace(item.ItemID) = True AndAlso
            Not String.IsNullOrWhiteSpace(item.PickedFromSlotLocation) = True Then
                'First try an update
                command.Parameters.Clear()
                ' Matches on item, slot and user together, so the same item picked by a different
                ' user or from a different slot is not touched here and goes to the insert below.
                command.CommandText = <![CDATA[
update o set ToteID = @ToteID, IsPicked = 1
from OoShipmentPickerList o
Where ItemID = @ItemID
And SlotID = @SlotID
and UserID = @UserID
]]>.Value()
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@userid", userId))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", item.ItemID, 50))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotID", item.PickedFromSlotLocation, 50))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ToteID", toteId, 50))
                Dim rowCount As Integer = command.ExecuteNonQuery()
                ' Zero rows means no picker row exists for this item, slot and user combination,
                ' so a new row is inserted with IsPicked already set to 1.
                If rowCount = 0 Then
                    AppLogger.LogMsg(LogLevel.Debug, "SetItemPickedToTote.  Update set returned more than one row " +
                                     item.ItemID + " , " +
                                     userId.ToString() + "," + item.PickedFromSlotLocation + "," + toteId)
                    'try an insert
                    command.Parameters.Clear()
                    command.CommandText = <![CDATA[
insert into OoShipmentPickerList ([ItemID],[UserID],[SlotID],[ToteID], [IsPicked])
values (@ItemID, @UserID, @SlotID, @ToteID, 1)

]]>.Value()
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", item.ItemID, 50))
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotID", item.PickedFromSlotLocation, 50))
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ToteID", toteId, 50))
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@userid", userId))
                    rowCount = command.ExecuteNonQuery()
                    ' An insert that adds no row ends the call with an error response.
                    If rowCount = 0 Then
                        response.SetError(ErrorCode.GenericSqlError, String.Format("Unable to set Item {0} qty {1} to Tote {2}. Either Pending qty in Tote > 1, Item was unavailable for this Tote", item.ItemID, item.QtyPicked, toteId))
                        Return response

                    End If
                End If
                ' Reached after either a matching update or a successful insert.
                response.ClearError()
            Else
                response.SetError(ErrorCode.GenericSqlError, "Input parameter ItemID or PickedFromSlotLocation or ToteID were empty.")
                Return response
            End If
        Catch ex As Exception
            ' The full exception is logged, but only its message goes back in the response.
            AppLogger.LogMsg(LogLevel.Error, String.Format("SetItemPickedToTote. Error in SetItemPickedToTote {0}.", ex))
            response.SetError(ErrorCode.GenericSqlError, String.Format("Exception encountered in SetItemPickedToTote. {0}.", ex.Message))
            Return response


        End Try

        Return response
    End Function


    ''' <summary>
    ''' Moves every picker row for each item in the given tote into the archive table and then
    ''' deletes it. The method returns False if any item fails, but it keeps processing the
    ''' remaining items instead of stopping at the first failure. An empty item list returns True.
    ''' </summary>
    Private Function RemoveItemsFromTote(command As SqlCommand, items As List(Of GalaxyShipmentItem),
                                                         toteId As String) As Boolean
        Dim success As Boolean = True ' true for success.
        Dim processedItemIds As List(Of String) = New List(Of String)()
        Try
            For Each item As GalaxyShipmentItem In items

                If Not String.IsNullOrWhiteSpace(item.ItemID) = True AndAlso
                   Not String.IsNullOrWhiteSpace(toteId) = True Then

                    command.Parameters.Clear()
                    ' The two statements run as one batch through a single ExecuteNonQuery, so the
                    ' archive copy happens before the delete. The select * copy depends on the
                    ' archive table having the same column layout as the live table.
                    command.CommandText = <![CDATA[

insert into OoShipmentPickerList_archive select * from OoShipmentPickerList where 
ItemID = @ItemID and ToteID = @toteId

            Delete from OoShipmentPickerList where  ItemID = @ItemID and ToteID = @toteId]]> _
                                        .Value()
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", item.ItemID, 50))
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@toteID", toteId, 50))

                    Dim rowCount As Integer = command.ExecuteNonQuery()
                    ' A zero row count is only a failure the first time an ItemID is seen. If the
                    ' list holds the same ItemID twice, the first pass removes the rows and the
                    ' second pass finds none. For example, the list A, A gives counts n, 0, and
                    ' the result stays True.
                    If rowCount = 0 And Not processedItemIds.Contains(item.ItemID) = True Then
                        ' set to failure.
                        success = False
                    End If


                Else
                    ' set to failure.

                    success = False

                End If
                ' The ItemID is recorded even when the whitespace check failed.
                processedItemIds.Add(item.ItemID)

            Next
        Catch ex As Exception
            ' An exception stops the loop, so items after the failing one are not archived or
            ' removed.
            success = False
            AppLogger.LogMsg(LogLevel.Error, String.Format("Error in RemoveItemsFromTote {0}.", ex))

        End Try


        Return success
    End Function

    Private Function ReadItemStatus(command As SqlCommand, item As GalaxyShipmentItem) As Object

    End Function


    ''' <summary>
    ''' Looks up one cart by CartID. The return value only says whether the query ran. A missing
    ''' cart still returns True with cart left as Nothing, so callers must check both.
    ''' </summary>
    Private Function TryLoadCart(connection As SqlConnection, cartId As String, ByRef cart As GalaxyCart) As Boolean
        Dim success As Boolean = False
        ' The cart is reset before the query so a failed or empty lookup never leaves a previous
        ' value in the ByRef argument.
        cart = Nothing
        Try

            Using command As SqlCommand = New SqlCommand("select * from OoCart where CartID = @cartID", connection)
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@cartID", cartId, 50))

                Using reader As SqlDataReader = command.ExecuteReader()
                    ' Success is set once the reader opens, before any row is read, which is why
                    ' "not found" still counts as success.
                    success = True

                    ' Only the first matching row is used.
                    If reader.Read() Then
                        cart = New GalaxyCart()

                        With cart
                            .CartId = SqlConnectionManager _
                                .GetStringValue(reader.Item("CartID"))
                            .ShipKey = SqlConnectionManager.GetIntegerValue(reader.Item("ShipKey"))
                            .Status = SqlConnectionManager.GetIntegerValue(reader.Item("Status"))
                            .CreateDate = SqlConnectionManager.GetDateValue(reader.Item("CreateDate"))
                            .SOKey = SqlConnectionManager.GetIntegerValue(reader.Item("SOKey"))

                        End With
                    End If
                End Using
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "GetCartFromDb. Error in GetCartFromDb {0}.", ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Loads every cart assigned to a shipment. It returns True with an empty list when none match,
    ''' and False only when the query throws.
    ''' </summary>
    Private Function LoadCartsByShipKey(connection As SqlConnection, shipKey As Integer, ByRef carts As List(Of GalaxyCart)) _
        As Boolean

        Dim success As Boolean = False
        ' The list is created before the query, so the ByRef argument is never Nothing. It may
        ' hold a partial set of carts if reading fails midway.
        carts = New List(Of GalaxyCart)()

        Try

            Using command As SqlCommand = New SqlCommand("select * from OoCart where ShipKey = @shipKey", connection)
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", shipKey))

                Using reader As SqlDataReader = command.ExecuteReader()
                    success = True

                    Do While reader.Read()
                        Dim cart As GalaxyCart = New GalaxyCart()

                        With cart
                            .CartId = SqlConnectionManager _
                                .GetStringValue(reader.Item("CartID"))
                            .ShipKey = SqlConnectionManager.GetIntegerValue(reader.Item("ShipKey"))
                            .Status = SqlConnectionManager.GetIntegerValue(reader.Item("Status"))
                            ' SOKey is not read here, unlike in TryLoadCart, so carts from this
                            ' method keep the default SOKey.
                            .CreateDate = SqlConnectionManager.GetDateValue(reader.Item("CreateDate"))

                        End With

                        carts.Add(cart)
                    Loop
                End Using
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "GetCartsForShipment. Error in GetCartsForShipment {0}.",
                             ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Writes a cart's ShipKey, Status and CreateDate back by CartID. It succeeds only when exactly
    ''' one row changes, so an unknown CartID returns False.
    ''' </summary>
    Private Function UpdateCart(connection As SqlConnection, cart As GalaxyCart) As Boolean
        Dim success As Boolean = False

        If cart Is Nothing Then
            Return False
        End If

        Try

            Using command As SqlCommand = New SqlCommand(
                    "update OoCart set ShipKey = @shipKey, Status=@status, CreateDate=@created where CartID=@cartID",
                    connection)

                ' A ShipKey of 0 is stored as NULL, which detaches the cart from any shipment. For
                ' example, a cart with ShipKey 0 and Status 2 writes ShipKey NULL and Status 2.
                If cart.ShipKey = 0 Then
                    command.Parameters.AddWithValue("@shipKey", DBNull.Value)

                Else
                    command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", cart.ShipKey))
                End If

                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@status", cart.Status))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@created", cart.CreateDate, True))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@cartID", cart.CartId, 50))
                success = command.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "UpdateCartInDb. Error in UpdateCartInDb {0}.", ex.Message)

        End Try


        Return success
    End Function


    ''' <summary>
    ''' Deletes all OoCartDetail rows for a shipment key using the caller's command. Deleting zero
    ''' rows is reported as False, so a shipment with no detail rows looks like a failure.
    ''' </summary>
    Private Function DeleteCartRecord(command As SqlCommand, shipKey As Integer) As Boolean
        Dim success As Boolean = False

        Try
            command.Parameters.Clear()
            command.CommandText = <![CDATA[
Delete From OoCartDetail where ShipKey = @shipKey
]]>.Value()
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", shipKey))
            success = command.ExecuteNonQuery() >= 1
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "ClearCartDetailsInDb. Error in ClearCartDetailsInDb {0}.",
                             ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Opens a command on the given connection only for the insert and disposes it afterwards.
    ''' </summary>
    Private Function SaveShipment(connection As SqlConnection, ByRef shipment As GalaxyShipment) As Boolean
        Using command = connection.CreateCommand()
            Return InsertShipment(command, shipment)

        End Using

    End Function

    ''' <summary>
    ''' Inserts a new open shipment and writes the generated identity back into shipment.ShipKey.
    ''' Callers read the new key from the object after the call.
    ''' </summary>
    Private Function InsertShipment(command As SqlCommand, ByRef shipment As GalaxyShipment) As Boolean
        Dim success As Boolean = False

        Try
            command.Parameters.Clear()
            ' The new row always starts with Closed 0 and with ClosedDate and UserID NULL.
            ' scope_identity returns the identity created by this insert in the same batch.
            command.CommandText = <![CDATA[
Insert into OoShipment (SOKey, CreateDate, Closed, Status, ClosedDate, UserID) 
Values (@SOKey, @createDate, 0, @status, null, null);
select scope_identity();
]]>.Value()
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOKey", shipment.SOKey))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@createDate", shipment.CreateDate, False))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@status", shipment.Status))

            ' If no identity comes back, the conversion throws and the catch reports failure. A
            ' key of 0 also counts as failure.
            shipment.ShipKey = CInt(command.ExecuteScalar())
            success = shipment.ShipKey <> 0

        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Critical, "InsertNewShipment: Exception in InsertNewShipment {0}. {1}",
                             shipment.ToString(), ex.Message)

        End Try


        Return success
    End Function


    ''' <summary>
    ''' Updates the status and closing fields of an existing shipment by ShipKey. It succeeds only
    ''' when exactly one row changes.
    ''' </summary>
    Private Function UpdateShipmentStatus(command As SqlCommand, shipment As GalaxyShipment) As Boolean
        Dim success As Boolean = False

        Try
            command.Parameters.Clear()
            command.CommandText = <![CDATA[
update OoShipment set Status=@status, Closed=@closed, ClosedDate=@closeDate where ShipKey = @shipKey
]]>.Value()

            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@status", shipment.Status))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@closed", shipment.Closed))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@closeDate", shipment.ClosedDate, True))
            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", shipment.ShipKey))

            success = command.ExecuteNonQuery = 1

        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Critical, "UpdateExistingShipmnent: Shipment {0}. {1}", shipment.ToString(),
                             ex.Message)

        End Try


        Return success
    End Function

    ''' <summary>
    ''' Sets the picked quantity and status on a shipment detail row. It returns True only when
    ''' exactly one row is updated.
    ''' </summary>
    Private Function UpdateShipmentCode(connection As SqlConnection, shipKey As Integer, qty As Integer, status As Integer) As _
        Boolean
        Dim success As Boolean = False

        Try

            Using command As SqlCommand = connection.CreateCommand()
                command.Parameters.Clear()
                command.CommandText = <![CDATA[
update OoShipmentDetail set QtyPicked = @qty,Status=@status where ShipKey = @shipKey and SerialKey = @serialKey
]]>.Value()
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@qty", qty))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@status", status))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", shipKey))
                command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@serialKey", shipKey))
                success = command.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Critical, "UpdateShipmentItem: Item {0} {1}. {2}", shipKey.ToString(), qty.ToString(),
                             ex.Message)

        End Try

        Return success
    End Function

    ''' <summary>
    ''' Opens a command on the connection and deletes the shipment's detail rows through
    ''' DeleteShipmentItems. The OoShipment row itself is not touched here.
    ''' </summary>
    Private Function TryDeleteShipment(connection As SqlConnection, shipKey As Integer) As Boolean
        Dim success As Boolean = False

        Try

            Using command As SqlCommand = connection.CreateCommand()
                success = DeleteShipmentItems(command, shipKey)
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Critical, "DeleteShipmentItems:  Shipkey {0}. {1}", shipKey.ToString(), ex.Message)

        End Try

        Return success
    End Function

    ''' <summary>
    ''' Deletes every detail row for the shipment key. Like DeleteCartRecord, it reports False when
    ''' there were no rows to delete.
    ''' </summary>
    Private Function DeleteShipmentItems(command As SqlCommand, shipKey As Integer) As Boolean
        Dim success As Boolean = False

        Try
            command.Parameters.Clear()
            command.CommandText = <![CDATA[
delete from OoShipmentDetail where shipkey = @shipkey
]]>.Value()

            command.Parameters.Add(SqlConnectionManager.AsSqlParameter("@shipKey", shipKey))
            success = command.ExecuteNonQuery() > 0
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Critical, "DeleteShipmentItems:  Shipkey {0}. {1}", shipKey.ToString(), ex.Message)

        End Try

        Return success
    End Function


End Class
