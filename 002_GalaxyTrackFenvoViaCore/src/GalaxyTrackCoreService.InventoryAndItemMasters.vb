' Inventory and item-master operations of the IMS service contract, run against the SQL Server
' database. Each public method builds a response that starts as a timed-out error. It then checks
' AuthToken through TryGetStationOnConnection on the same connection, and either copies the
' station's error into the response or clears it. Only after a successful check does it call a
' private helper, which runs a SQL statement taken from project resources and reports failure
' through a ByRef message or the response itself. The inventory transfer wraps its two statements
' in one transaction; every other helper runs a single statement without one.
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports RenleTro.WCFUtils
Imports System.Data.SqlClient
Imports RenleTro.Utils
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Data
Imports RenleTro.Logger
Imports Westwind.Utilities
Imports RenleTro

Partial Public Class GalaxyTrackCoreIMSService
    Implements IMS.ICoreIMSService

    ''' <summary>
    ''' Move inventory from one Slot to another
    ''' </summary>
    Public Function TransferInventoryData(ByVal AuthToken As String, ByVal removedInvItem As IMS.Inventory, ByVal incInvItem As IMS.Inventory) As CoreResponse Implements IMS.ICoreIMSService.TransferInventoryData

        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        ' The response begins in an error state. The station check below always either replaces
        ' that error with the station's own error or clears it, so the later work runs only for an
        ' authenticated station.
        Dim getResp As New CoreResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim failedSerials As String = String.Empty

        Using dbc As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            ' The token is resolved to a station on the same connection that the later commands
            ' use. On failure, the returned station object carries the error code and message that
            ' are copied into the response.
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(dbc, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then
                ' Move writes any failure into getResp itself. Its Boolean return is ignored here,
                ' so getResp alone carries the outcome back to the caller.
                Move(dbc, removedInvItem, incInvItem, getResp)
            End If

        End Using

        Return getResp

    End Function

    ''' <summary>
    ''' Merges one inventory record into another. The incoming record's quantity is set to the sum
    ''' of both quantities, then the removed record is deleted, all inside one transaction so stock
    ''' is neither duplicated nor lost. For example, a removed sQty of 5 and an incoming sQty of 3
    ''' set the incoming row to 8 and delete the row keyed by removedInvItem.pk.
    ''' </summary>
    Private Shared Function Move(ByVal s As SqlConnection, ByVal removedInvItem As IMS.Inventory, ByVal incInvItem As IMS.Inventory, ByRef resp As CoreMessage) As Boolean
        Dim sqlQuery As String = My.Resources.UpdateInventoryQty
        Dim result As Boolean
        ' The sum comes from the quantities the caller supplies, not from values re-read from the
        ' database, so stale client values are written as they are.
        Dim newQty = removedInvItem.sQty + incInvItem.sQty

        Try
            ' Every command on this connection must be given this transaction, because SqlClient
            ' refuses to run a command on a connection with a pending local transaction unless the
            ' command is enlisted in it.
            Dim tran As SqlTransaction = s.BeginTransaction("TransferTransaction")

            Using cmd As New SqlCommand(sqlQuery, s, tran)
                ' @IN_IMKEY selects the row that receives the merged quantity.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@IN_IMKEY", incInvItem.pk, Integer.MaxValue, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QTY", newQty, Integer.MaxValue, True))

                ' Zero affected rows means no incoming record matched. This counts as failure,
                ' which skips the delete and leads to a rollback.
                result = (cmd.ExecuteNonQuery() > 0)
                If result Then
                    'Remove old record
                    cmd.CommandText = My.Resources.DeleteInventoryRecord
                    ' The parameters are cleared so that only @IMKEY reaches the delete statement.
                    ' Reusing the same command keeps the delete inside the transaction.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@IMKEY", removedInvItem.pk, Integer.MaxValue, True))
                    ' The delete must also affect at least one row, otherwise the quantity update
                    ' is rolled back too.
                    result = (cmd.ExecuteNonQuery() > 0)
                End If

                If result Then
                    ' Both statements succeeded, so the pair is committed. CommitTransaction is
                    ' given resp so it can record its own outcome.
                    CommitTransaction(tran, resp)
                Else
                    AppLogger.LogMsg(LogLevel.Error, "Inventory transfer failed, rolling back transaction")
                    resp.SetError(ErrorCode.ErrDbOp, "Failed to transfer inventory")
                    ' A failed rollback is only logged and not rethrown, so resp keeps the
                    ' transfer error set just above.
                    Try
                        tran.Rollback()
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.Error, String.Format("Transaction rollback failed: {0}", ex.Message))
                    End Try
                End If
            End Using
        Catch ex As Exception
            ' Any exception, including one from BeginTransaction, ends in a False result with the
            ' exception text placed in resp.
            result = False
            resp.SetError(ErrorCode.ErrDbOp, ex.Message)
        End Try

        Return result

    End Function


    ''' <summary>
    ''' Deletes one inventory record by key and turns the helper's row count into a response: zero
    ''' rows gives not found, a positive count gives success, and a negative value gives a database
    ''' error.
    ''' </summary>
    Public Function DeleteItemInventoryRecord(ByVal AuthToken As String, ByVal imKey As Long) As CoreResponse Implements IMS.ICoreIMSService.DeleteItemInventoryRecord
        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New CoreResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        ' The -2 starting value is replaced whenever the station check passes, because
        ' DeleteInventoryRecord always returns a count or -1.
        Dim result As Integer = -2
        Dim failedSerials As String = String.Empty

        Using dbc As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(dbc, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then
                ' getResp.ErrMsg is passed ByRef, so an exception message from the helper is
                ' written back into the response's message.
                result = DeleteInventoryRecord(dbc, imKey, getResp.ErrMsg)

                ' Deleting a key that does not exist affects 0 rows. For key 42 this yields
                ' ErrNotFound with the message "Inventory record 42 does not exist".
                If result = 0 Then
                    getResp.SetError(ErrorCode.ErrNotFound, _
                                       String.Format("Inventory record {0} does not exist", imKey))
                    ' Good results, so clear return string
                ElseIf result > 0 Then
                    getResp.ClearError()
                Else
                    ' Record update failed due to DB updating problem, set Err Code, but message will be in string returned by ref 
                    getResp.ErrCode = ErrorCode.ErrDbOp
                End If
            End If
        End Using

        Return getResp

    End Function

    ''' <summary>
    ''' Returns the number of rows the delete statement reports, or -1 if it throws. This runs
    ''' outside any transaction, so the delete takes effect immediately.
    ''' </summary>
    Private Shared Function DeleteInventoryRecord(ByVal s As SqlConnection, _
                                                   ByVal imKey As Long, _
                                                   ByRef resultMessage As String) As Integer

        Dim numDeleted As Integer = -1

        Try
            Using cmd As SqlClient.SqlCommand = s.CreateCommand()
                cmd.CommandText = My.Resources.DeleteInventoryRecord
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@IMKEY", imKey))
                numDeleted = cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            ' -1 lets the caller tell a failed statement apart from a statement that matched
            ' nothing (0).
            numDeleted = -1
            resultMessage = ex.Message
        End Try

        Return numDeleted

    End Function

    ''' <summary>
    ''' Inserts a new item master row for an authenticated caller, reporting a database error with
    ''' the helper's message when the insert does not succeed.
    ''' </summary>
    Public Function CreateItemMaster(ByVal AuthToken As String, ByVal Item As IMS.ItemMaster) As CoreResponse Implements IMS.ICoreIMSService.CreateItemMaster

        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New CoreResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim result As String = String.Empty

        Using dbc As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(dbc, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then

                ' result receives an exception message only when the helper throws. An insert that
                ' affects a count other than one without throwing gives ErrDbOp with an empty
                ' message.
                If Not InsertItemMaster(dbc, Item, result) Then
                    getResp.SetError(ErrorCode.ErrDbOp, result)
                Else
                    getResp.ClearError()
                End If
            End If
        End Using

        Return getResp

    End Function
    ''' <summary>
    ''' Succeeds only when exactly one row is inserted. An exception is caught and its text returned
    ''' through resultMessage.
    ''' </summary>
    Private Function InsertItemMaster(ByVal s As SqlConnection, _
                              ByVal Item As IMS.ItemMaster, _
                              ByRef resultMessage As String) As Boolean

        Try
            Using cmd As New SqlClient.SqlCommand(My.Resources.InsertItemMaster, s)

                ' The ItemID, Description and Source values are bound with the sizes 50, 100 and
                ' 100 given in these calls.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", Item.ItemID, 50, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Description", Item.Description, 100, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Source", Item.Source, 100, False))

                Return (cmd.ExecuteNonQuery = 1)

            End Using
        Catch ex As Exception
            resultMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks up a single item master by ItemId. A database failure gives ErrDbOp, while a
    ''' successful query that finds no row gives ErrNotFound.
    ''' </summary>
    Public Function ReadItemMaster(ByVal AuthToken As String, ByVal ItemId As String) As IMS.ItemMasterResponse Implements IMS.ICoreIMSService.ReadItemMaster

        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New IMS.ItemMasterResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim errMsg As String = String.Empty

        Using s As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(s, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then
                ' getResp.Item is passed ByRef, so the helper's result, or Nothing when no row
                ' matched, is written back into the response.
                If Not FetchItemMaster(s, ItemId, getResp.Item, errMsg) Then
                    getResp.SetError(ErrorCode.ErrDbOp, errMsg)
                ElseIf getResp.Item Is Nothing Then
                    getResp.SetError(ErrorCode.ErrNotFound, "Record not found")
                End If
            End If
        End Using

        Return getResp

    End Function

    ''' <summary>
    ''' Reads at most the first matching row into Item. Item is reset to Nothing before the query,
    ''' so an empty result leaves Nothing while still returning True, and the caller treats that as
    ''' not found.
    ''' </summary>
    Private Function FetchItemMaster(ByVal s As SqlConnection, _
                              ByVal ItemId As String, _
                              ByRef Item As IMS.ItemMaster, _
                              ByRef resultMessage As String) As Boolean

        Dim result As Boolean = False
        Dim sqlQuery = My.Resources.GetItemMaster

        Try
            Item = Nothing

            Using cmd As New SqlClient.SqlCommand(sqlQuery, s)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", ItemId, 50, True))
                Using sr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    ' True is set as soon as the reader opens, so an empty result set counts as a
                    ' successful query rather than an error.
                    result = True
                    If sr.Read Then

                        Item = New IMS.ItemMaster
                        With Item
                            .ItemID = SqlConnectionManager.GetStringValue(sr("ItemID"), , True)
                            .Description = SqlConnectionManager.GetStringValue(sr("Description"), , True)
                            .Source = SqlConnectionManager.GetStringValue(sr("Source"), , True)
                        End With
                    End If

                End Using

            End Using

        Catch ex As Exception
            result = False
            resultMessage = ex.Message
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns every item master row. An empty table gives ErrNotFound even though the query itself
    ''' succeeded.
    ''' </summary>
    Public Function ReadAllItemMasters(ByVal AuthToken As String) As IMS.ItemMasterListResponse Implements IMS.ICoreIMSService.ReadAllItemMasters
        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New IMS.ItemMasterListResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim errMsg As String = String.Empty

        Using s As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(s, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then
                ' getResp.ItemList is passed ByRef, so the list built by the helper is written
                ' back into the response.
                If Not FetchAllItemMasters(s, getResp.ItemList, errMsg) Then
                    getResp.SetError(ErrorCode.ErrDbOp, errMsg)
                ElseIf getResp.ItemList.Count = 0 Then
                    getResp.SetError(ErrorCode.ErrNotFound, "Record not found")
                End If
            End If
        End Using

        Return getResp

    End Function

    ''' <summary>
    ''' Builds a list with one item master per row returned. If reading throws partway, the result
    ''' is False, and ItemList may hold the rows read before the exception.
    ''' </summary>
    Private Function FetchAllItemMasters(ByVal s As SqlConnection, _
                              ByRef ItemList As List(Of IMS.ItemMaster), _
                              ByRef resultMessage As String) As Boolean

        Dim result As Boolean = False
        Dim sqlQuery = My.Resources.GetItemMasters

        Try
            ' ItemList is Nothing until the reader opens, so a failure in ExecuteReader leaves the
            ' caller with Nothing and a False result.
            ItemList = Nothing
            Using cmd As New SqlClient.SqlCommand(sqlQuery, s)

                Using sr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    ItemList = New List(Of IMS.ItemMaster)
                    result = True
                    While sr.Read()
                        Dim ItemMaster As New IMS.ItemMaster
                        ItemMaster.ItemID = SqlConnectionManager.GetStringValue(sr("ItemID"), , True)
                        ItemMaster.Description = SqlConnectionManager.GetStringValue(sr("Description"), , True)
                        ItemMaster.Source = SqlConnectionManager.GetStringValue(sr("Source"), , True)
                        ItemList.Add(ItemMaster)
                    End While

                End Using

            End Using

        Catch ex As Exception
            result = False
            resultMessage = ex.Message
        End Try


        Return result

    End Function

    ''' <summary>
    ''' Updates an existing item master for an authenticated caller.
    ''' </summary>
    Public Function UpdateItemMaster(ByVal AuthToken As String, ByVal Item As IMS.ItemMaster) As CoreResponse Implements IMS.ICoreIMSService.UpdateItemMaster

        ' Update a Item record
        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New CoreResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim errorMessage As String = String.Empty

        Using s As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(s, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            ' AndAlso short-circuits, so the update runs only when the station check left no
            ' error. A failed update puts ErrDbOp and the helper's message into the response.
            If Not getResp.IsError AndAlso Not UpdateItemMasterRow(s, Item, errorMessage) Then
                getResp.SetError(ErrorCode.ErrDbOp, errorMessage)
            End If
        End Using

        Return getResp

    End Function
    ''' <summary>
    ''' Succeeds only when exactly one row is affected. A statement that matches no row returns
    ''' False without setting resultMessage, and an exception returns False with its text.
    ''' </summary>
    Private Shared Function UpdateItemMasterRow(ByVal s As SqlConnection, _
                                                    ByVal Item As IMS.ItemMaster, _
                                                    ByRef resultMessage As String) As Boolean

        Try

            Using cmd As New SqlClient.SqlCommand(My.Resources.UpdateItemMaster, s)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", Item.ItemID, 50, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Description", Item.Description, 100, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Source", Item.Source, 100, False))

                Return (cmd.ExecuteNonQuery = 1)
            End Using

        Catch ex As Exception
            resultMessage = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Adds a unit-of-measure record for an item for an authenticated caller, in the same way as
    ''' CreateItemMaster.
    ''' </summary>
    Public Function CreateItemUnitMeasure(ByVal AuthToken As String, ByVal ItemUM As IMS.ItemUnitMeasure) As CoreResponse Implements IMS.ICoreIMSService.CreateItemUnitMeasure

        Dim sw = System.Diagnostics.Stopwatch.StartNew()

        GalaxyTrackCoreService.GetClientAddress()

        Dim getResp As New CoreResponse(ErrorCode.ErrTimedOut, "Request Timed Out")

        Dim station As StationMaster = Nothing
        Dim result As String = String.Empty

        Using dbc As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If Not GalaxyTrackCoreService.TryGetStationOnConnection(dbc, AuthToken, station) Then
                getResp.SetError(station.ErrCode, station.ErrMsg)
            Else
                getResp.ClearError()
            End If

            If Not getResp.IsError Then

                If Not InsertItemUnitMeasure(dbc, ItemUM, result) Then
                    getResp.SetError(ErrorCode.ErrDbOp, result)
                Else
                    getResp.ClearError()
                End If
            End If
        End Using

        Return getResp

    End Function

    ''' <summary>
    ''' Succeeds only when exactly one row is inserted. Exceptions are caught and their text
    ''' returned through resultMessage.
    ''' </summary>
    Private Function InsertItemUnitMeasure(ByVal s As SqlConnection, _
                              ByVal ItemUM As IMS.ItemUnitMeasure, _
                              ByRef resultMessage As String) As Boolean

        Try
            Using cmd As New SqlClient.SqlCommand(My.Resources.InsertItemUnitMeasure, s)

                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", ItemUM.ItemID, 50, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UnitOfMeasure", ItemUM.UnitOfMeasure, 50, False))
                ' conversionFactor is bound without a size argument, unlike the string parameters
                ' around it.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@conversionFactor", ItemUM.conversionFactor))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Barcode", ItemUM.Barcode, 50, False))

                Return (cmd.ExecuteNonQuery = 1)

            End Using
        Catch ex As Exception
            resultMessage = ex.Message
            Return False
        End Try

    End Function

End Class
