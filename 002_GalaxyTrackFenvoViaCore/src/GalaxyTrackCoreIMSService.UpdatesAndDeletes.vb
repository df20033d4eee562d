' Implements the update and delete operations of the IMS service contract for pallet receipts,
' pallet locations, inventory rows, locations, items and pallet history. Each public method
' follows the same path: open a scoped SQL connection, resolve the caller's station from the auth
' token on that connection, and only on success hand the same connection to a private shared
' helper that runs the write. Update helpers call stored procedures and report failure through a
' ByRef error string. The multi-table deletes and the history purge run inside a SqlTransaction
' and write errors straight into the response object, which the public method then returns.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreIMSService
    Implements RenleTro.GalaxyTrack.FenvoVia.Core.IMS.ICoreIMSService

#Region "!!! INBOUND Functions !!!"

#Region "Update functions"

    ''' <summary>
    ''' Returns DBWriteError with the exception text when the procedure throws. It also returns
    ''' DBWriteError when the procedure reports no affected rows, and in that case the message stays
    ''' the empty string set up below.
    ''' </summary>
    Public Function UpdatePalletReceipt(AuthToken As String, Pallet As PalletReceipt) As CoreResponse Implements ICoreIMSService.UpdatePalletReceipt
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        ' The response starts as a GeneralError with "Uncaught Error!", so any path that neither
        ' clears nor sets it still reports failure. On success it is cleared only by the station
        ' check.
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' The station lookup and the later write share this one connection and finish when the
            ' Using block disposes it. A failed lookup copies the station's own error code and
            ' message into the response.
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            ' Guards the write so that an invalid token never reaches the database.
            If Not Response.IsError Then
                If Not SavePalletReceipt(db, Pallet, outError) Then
                    Response.SetError(ErrorCode.DBWriteError, outError)
                End If
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Success means the procedure reported at least one affected row. A procedure that reports
    ''' none (for example, -1 or 0) yields False without an exception, leaving outError unchanged.
    ''' </summary>
    Private Shared Function SavePalletReceipt(db As SqlConnection, Pallet As PalletReceipt, ByRef outError As String) As Boolean
        Dim outResult As Boolean

        Try
            Using cmd As New SqlCommand("usp_IMSPalletReceipt_Upd", db)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", Pallet.PalletID, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PONumber", Pallet.PONumber, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Vendor", Pallet.Vendor, 50, True))
                ' PutAway is converted to a string and sent with a declared length of 1.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PutAway", CStr(Pallet.PutAway), 1, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UserID", Pallet.User, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TS", Pallet.TimeStamp, True))

                ' The count comes from ExecuteNonQuery, so the result depends on what the stored
                ' procedure reports as rows affected.
                outResult = cmd.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            ' Exceptions are turned into a False result plus the message, so nothing propagates to
            ' the service caller.
            outResult = False
            outError = ex.Message
        End Try

        Return outResult
    End Function

    ''' <summary>
    ''' reportEdit chooses which stored procedure records the move. Failures here are reported as
    ''' GeneralError, not DBWriteError.
    ''' </summary>
    Public Function UpdatePalletLocation(AuthToken As String, Pallet As PalletLocation, reportEdit As Boolean) As CoreResponse Implements ICoreIMSService.UpdatePalletLocation
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                ' On failure outError carries the exception message, or stays empty if the
                ' procedure simply affected no rows.
                If Not SavePalletLocation(db, Pallet, reportEdit, outError) Then
                    Response.SetError(ErrorCode.GeneralError, outError)
                End If
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Both procedures receive the identical parameter set. Only the procedure name changes with
    ''' reportEdit.
    ''' </summary>
    Private Shared Function SavePalletLocation(db As SqlConnection, Pallet As PalletLocation, reportEdit As Boolean, ByRef outError As String) As Boolean
        Dim outResult As Boolean

        Dim query As String
        ' For example, reportEdit = True runs usp_IMSPalletLocation_ReportEdit, and False runs
        ' usp_IMSPalletLocation_Upd.
        If reportEdit Then
            query = "usp_IMSPalletLocation_ReportEdit"
        Else
            query = "usp_IMSPalletLocation_Upd"
        End If

        Try
            Using cmd As New SqlCommand(query, db)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", Pallet.PalletID, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ToLocation", Pallet.ToLocation, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@FromLocation", Pallet.FromLocation, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@State", Pallet.State, 20, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UserID", Pallet.User, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TS", Pallet.TimeStamp, True))

                outResult = cmd.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            outResult = False
            outError = ex.Message
        End Try

        Return outResult
    End Function

    ''' <summary>
    ''' Follows the same token check, then calls usp_InventoryMaster_Upd. A write failure maps to
    ''' DBWriteError.
    ''' </summary>
    Public Function UpdateInventoryData(AuthToken As String, Item As Inventory) As CoreResponse Implements ICoreIMSService.UpdateInventoryData
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                If Not UpdateInventoryDataInDatabase(db, Item, outError) Then
                    Response.SetError(ErrorCode.DBWriteError, outError)
                End If
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Uses the same rule as the other update helpers: True only when the procedure reports more
    ''' than zero affected rows, otherwise False with any exception message in outError.
    ''' </summary>
    Private Shared Function UpdateInventoryDataInDatabase(db As SqlConnection, Item As Inventory, ByRef outError As String) As Boolean
        Dim outResult As Boolean

        Dim query As String = "usp_InventoryMaster_Upd"
        Try
            Using cmd As New SqlCommand(query, db)
                cmd.CommandType = CommandType.StoredProcedure
                ' The key is sent as a string with Int32.MaxValue as its declared size.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@id", CStr(Item.pk), Int32.MaxValue, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", Item.ItemID, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Location", Item.Location, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@BINLocation", Item.BINLocation, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletId", Item.PalletID, 50, True))
                ' The quantity is taken from sQty and converted to a string in the same way as the
                ' key.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Qty", CStr(Item.sQty), Int32.MaxValue, True))

                outResult = cmd.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            outResult = False
            outError = ex.Message

        End Try
        Return outResult
    End Function

#End Region

#Region "Delete functions"

    ''' <summary>
    ''' Unlike the update methods, no error string is checked here. The transaction helper writes
    ''' its outcome directly into Response, and its Boolean result is ignored.
    ''' </summary>
    Public Function DeleteLocData(AuthToken As String, SentLocID As String) As CoreResponse Implements ICoreIMSService.DeleteLocData
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                ' Response is passed ByRef so that the helper's SetError calls, and anything
                ' CommitTransaction records, reach the returned object.
                DeleteLocDataInTransaction(db, SentLocID, Response)
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Deletes the location row and then its capacity rows as one unit. The transaction is
    ''' committed through CommitTransaction or rolled back, and the outcome is reported on the
    ''' response rather than the return value.
    ''' </summary>
    Private Shared Function DeleteLocDataInTransaction(db As SqlConnection, SentLocID As String, ByRef response As CoreMessage) As Boolean
        Dim outResult As Boolean

        Try
            ' BeginTransaction is inside the Try, so any exception it raises lands in the outer
            ' Catch as a DBWriteError.
            Dim myTrans As SqlTransaction = db.BeginTransaction("DeleteLocTrans")

            Using cmd As New SqlCommand("delete from Locations where LocID=@LocID", db, myTrans)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@LocID", SentLocID, 10, False))
                ' The location row itself must exist. For example, if the ID matches no row, the
                ' count is 0, the capacity delete is skipped, and the transaction is rolled back
                ' with "Failed to update DB".
                outResult = cmd.ExecuteNonQuery > 0
                If outResult Then
                    cmd.CommandText = "delete from LocationsCapacity where LocID=@LocID"
                    ' The same command and parameter are reused with new text. Here ">= 0" lets a
                    ' location with no capacity rows still commit, for example counts 1 then 0
                    ' still commit.
                    outResult = cmd.ExecuteNonQuery >= 0
                End If

                ' Commit is delegated to CommitTransaction, which is handed the same response
                ' object.
                If outResult Then
                    CommitTransaction(myTrans, response)
                Else
                    AppLogger.LogMsg(LogLevel.Error, "Failed to update DB")
                    response.SetError(ErrorCode.DBWriteError, "Failed to update DB")
                    ' A rollback failure is only logged, so the response keeps the DBWriteError
                    ' already set above.
                    Try
                        myTrans.Rollback()
                    Catch ex1 As Exception
                        AppLogger.LogMsg(LogLevel.Error, $"Rollback failed: {ex1.Message}")
                    End Try
                End If

            End Using
        Catch ex As Exception
            ' Exceptions from the deletes or from BeginTransaction end here. No rollback is
            ' attempted on this path.
            outResult = False
            response.SetError(ErrorCode.DBWriteError, ex.Message)
        End Try

        Return outResult
    End Function

    ''' <summary>
    ''' An item delete is a single statement with no transaction. A failure, including deleting an
    ''' ID that does not exist, is reported as GeneralError.
    ''' </summary>
    Public Function DeleteItemData(AuthToken As String, ItemID As String) As CoreResponse Implements ICoreIMSService.DeleteItemData
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                ' outError is empty when the delete simply matched no rows, and it holds the
                ' exception text when the command threw.
                If Not DeleteItemRecord(db, ItemID, outError) Then
                    Response.SetError(ErrorCode.GeneralError, outError)
                End If
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Returns True only when at least one ItemMaster row was removed.
    ''' </summary>
    Private Shared Function DeleteItemRecord(db As SqlConnection, ItemID As String, ByRef outError As String) As Boolean
        Dim outResult As Boolean

        Try
            Using cmd As New SqlCommand("delete from ItemMaster where ItemID=@ItemID", db)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", ItemID, 50, True))

                ' A count of 0 (no matching ItemID) yields False without an exception.
                outResult = cmd.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            outResult = False
            outError = ex.Message
        End Try

        Return outResult
    End Function

    ''' <summary>
    ''' Routes the request through the same token check, then deletes the pallet header and details
    ''' in one transaction. The outcome is carried on Response.
    ''' </summary>
    Public Function DeletePalletReceipt(AuthToken As String, PalletID As String) As CoreResponse Implements ICoreIMSService.DeletePalletReceipt
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                DeletePalletReceiptInTransaction(db, PalletID, Response)
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Mirrors the location delete: the header row must exist, and its detail rows are then removed
    ''' within the same transaction.
    ''' </summary>
    Private Shared Function DeletePalletReceiptInTransaction(db As SqlConnection, palletID As String, ByRef response As CoreMessage) As Boolean
        Dim outResult As Boolean

        Try
            Dim myTrans As SqlTransaction = db.BeginTransaction("DeletePalletTrans")

            Using cmd As New SqlCommand("delete from PalletReceipt where PalletID=@PalletID", db, myTrans)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", palletID, 50, True))
                ' A missing PalletReceipt row gives 0, so the detail delete is skipped and the
                ' transaction is rolled back.
                outResult = cmd.ExecuteNonQuery > 0
                If outResult Then
                    cmd.CommandText = "delete from PalletReceiptDetail where PalletID=@PalletID"
                    ' ">= 0" allows a pallet with no detail rows to commit, for example counts 1
                    ' then 0 still commit.
                    outResult = cmd.ExecuteNonQuery >= 0
                End If

                If outResult Then
                    CommitTransaction(myTrans, response)
                Else
                    AppLogger.LogMsg(LogLevel.Error, "Failed to update DB")
                    response.SetError(ErrorCode.DBWriteError, "Failed to update DB")
                    Try
                        myTrans.Rollback()
                    Catch ex1 As Exception
                        AppLogger.LogMsg(LogLevel.Error, $"Rollback failed: {ex1.Message}")
                    End Try
                End If

            End Using
        Catch ex As Exception
            outResult = False
            response.SetError(ErrorCode.DBWriteError, ex.Message)
        End Try

        Return outResult
    End Function

    ''' <summary>
    ''' Purges pallet history rows by timestamp inside a transaction. The result is reported through
    ''' Response.
    ''' </summary>
    Public Function DeletePalletHist(AuthToken As String, Timestamp As Date) As CoreResponse Implements ICoreIMSService.DeletePalletHist
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New CoreResponse(ErrorCode.GeneralError, "Uncaught Error!")
        Dim sm As StationMaster = Nothing
        Dim outError As String = String.Empty

        Using db As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If GalaxyTrackCoreService.TryGetStationOnConnection(db, AuthToken, sm) Then
                Response.ClearError()
            Else
                Response.SetError(sm.ErrCode, sm.ErrMsg)
            End If

            If Not Response.IsError Then
                DeletePalletHistInTransaction(db, Timestamp, Response)
            End If
        End Using

        Return Response
    End Function

    ''' <summary>
    ''' Runs one delete in a transaction. A purge that removes nothing is treated as a failure and
    ''' rolled back.
    ''' </summary>
    Private Shared Function DeletePalletHistInTransaction(db As SqlConnection, Timestamp As Date, ByRef response As CoreMessage) As Boolean
        Dim outResult As Boolean

        Try
            Dim myTrans As SqlTransaction = db.BeginTransaction("DeletePalletHistTrans")

            ' The comparison is strict: it removes rows whose TS is later than the given value,
            ' and a row stamped exactly at Timestamp is kept.
            Using cmd As New SqlCommand("delete from PalletHistory where TS > @Timestamp", db, myTrans)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Timestamp", Timestamp, False))
                ' For example, if no row is newer than Timestamp, the count is 0, the transaction
                ' is rolled back, and the response carries DBWriteError "Failed to update DB".
                outResult = cmd.ExecuteNonQuery > 0
                If outResult Then
                    CommitTransaction(myTrans, response)
                Else
                    AppLogger.LogMsg(LogLevel.Error, "Failed to update DB")
                    response.SetError(ErrorCode.DBWriteError, "Failed to update DB")
                    Try
                        myTrans.Rollback()
                    Catch ex1 As Exception
                        AppLogger.LogMsg(LogLevel.Error, $"Rollback failed: {ex1.Message}")
                    End Try
                End If

            End Using
        Catch ex As Exception
            outResult = False
            response.SetError(ErrorCode.DBWriteError, ex.Message)
        End Try

        ' Callers ignore this value; the response carries the result.
        Return outResult
    End Function

#End Region

#End Region

End Class
