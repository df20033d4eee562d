' Serves the IMS operations of ICoreIMSService: station access and user calls are forwarded to
' GalaxyTrackCoreService, while inventory, activity and location work runs here against the
' GalaxyTrack SQL database. Each data method follows the same order: open one connection, check
' AuthToken with TryGetStationOnConnection on that connection, then call a private loader or
' writer. That helper returns False and fills an error message when an exception occurs. Every
' response starts as error 255 with the general message and is cleared only when the station check
' succeeds, so a caller never sees success from a request whose token was rejected. A successful
' read that returns no rows is reported as InventoryHasNoRecords.
Imports System.ServiceModel
Imports System.ServiceProcess
Imports RenleTro.Data
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.Logger

Partial Public Class GalaxyTrackCoreIMSService
    Implements ICoreIMSService

#Region "Setup"
    Public Sub New()
        MyBase.New()
        ' Core setup runs each time an instance is constructed, before any contract method can be
        ' called on it.
        GalaxyTrackCore.InitBasicCore()
    End Sub

    Public Function GetVersion() As String Implements ICoreIMSService.GetVersion
        ' Reports the version of the running application assembly, not a database or contract
        ' version.
        Return My.Application.Info.Version.ToString()
    End Function
#End Region
#Region "Access"
    Public Function AuthenticateStation(ActivationKey As String, ByRef UsrRecord As RenleTro.GalaxyTrack.FenvoVia.Core.UserRecord) As CoreAuthResponse Implements IAuthBase.AuthenticateStation
        ' UsrRecord is passed on ByRef, so whatever the shared authentication assigns to it
        ' reaches this method's caller.
        Return GalaxyTrackCoreService.AuthenticateImsStation(ActivationKey, UsrRecord)
    End Function

    Public Sub StationLogOff(AuthToken As String) Implements ICoreIMSService.StationLogOff
        GalaxyTrackCoreService.ReportStationDisconnect(AuthToken)
    End Sub

    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreIMSService.SetStationStatus
        Return GalaxyTrackCoreService.UpdateStationStatus(AuthToken, Status)

    End Function
#End Region

    Public Function GetUserList() As UserListResponse Implements ICoreIMSService.GetUserList
        ' Unlike the other data methods, this one takes no AuthToken and does no station check
        ' before returning the list.
        Return GalaxyTrackCoreService.GetAllUsers()
    End Function

#Region "Functions"

#Region "Inventory"

    Public Function RetrieveInventoryWithPalletLocationByItemId(AuthToken As String, ItemIDs As List(Of String)) As List(Of InventoryWithPalletLocationListResponse) Implements ICoreIMSService.RetrieveInventoryWithPalletLocationByItemId

        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()


        Dim results As New List(Of InventoryWithPalletLocationListResponse)
        Dim myStation As StationMaster = Nothing
        Dim FirstResponse As Boolean = False
        Dim errMsg As String = String.Empty

        ' The placeholder error stays as the only entry if the station check fails. It is also the
        ' slot the first item's list will overwrite.
        results.Add(New InventoryWithPalletLocationListResponse(255, My.Resources.ServerErrMsg_GENERAL))

        Using conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If GalaxyTrackCoreService.TryGetStationOnConnection(conn, AuthToken, myStation) Then

                results(0).ClearError() ' provide a initial good result.
            Else
                ' The station object carries the code and message of the failed lookup, and these
                ' become the single returned entry.
                results(0).SetError(myStation.ErrCode, myStation.ErrMsg)
            End If

            If Not results(0).IsError Then
                ' Each ItemID gets its own response with its own error state, so one item with no
                ' rows or a failed query does not fail the others.
                For Each ItemID In ItemIDs
                    Dim mylist As New InventoryWithPalletLocationListResponse
                    ' errMsg is shared across iterations, but it is only read on the failure
                    ' branch, right after the loader has overwritten it.
                    If LoadPalletInventory(conn, ItemID, mylist.ItemList, errMsg) Then

                        If mylist.ItemList.Count = 0 Then
                            mylist.SetError(ErrorCode.InventoryHasNoRecords, My.Resources.ServerErrMsg_InventoryHasNoRecords)
                        End If
                    Else
                        mylist.SetError(ErrorCode.CustomError, errMsg)
                    End If

                    '"adds" the list. On first item it adds to the top of the result, replacing the blank held there before
                    ' after first loop, it adds new list items.
                    If Not FirstResponse Then
                        ' Results keep the same order as ItemIDs. For example, {"A","B","C"} gives
                        ' three entries with index 0 for "A". If ItemIDs is empty and the token is
                        ' valid, the cleared placeholder is returned alone with no list data.
                        results(0) = mylist
                        FirstResponse = True
                    Else
                        results.Add(mylist)
                    End If
                Next
            End If
        End Using

        Return results
    End Function

    ''' <summary>
    ''' Fills result with every inventory row for itemId, joined to its pallet locations. On an
    ''' exception it returns False and puts the message in errMsg.
    ''' </summary>
    Private Function LoadPalletInventory(cn As SqlClient.SqlConnection, itemId As String, ByRef result As List(Of InventoryWithPalletLocation), ByRef errMsg As String) As Boolean
        Dim success As Boolean = False
        Dim sql As String
        ' The LEFT JOIN keeps inventory rows that have no pallet location, and for those rows
        ' every pl column is NULL. An inventory row whose pallet has several location rows appears
        ' once per match.
        sql = "SELECT i.[pk], i.[ItemID], i.[Location], i.[BINLocation], i.[PalletID], i.[Quantity], i.[RowVer], pl.[Rowid] , pl.[FromLocation] , pl.[ToLocation] , pl.[PalletID] , pl.[State] , pl.[User] , pl.[TimeStamp]	FROM [IMSInventory] as i Left JOIN IMSPalletLocation as pl ON i.palletid = pl.palletID WHERE [ItemID] = @ItemID"

        ' If the command fails before the reader opens, the caller's list is left as Nothing and
        ' False is returned.
        result = Nothing

        Try
            Using cmd As New SqlClient.SqlCommand(sql, cn)
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@ItemID", itemId, 50, True))
                Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    ' The list is created only once the reader is open. A failure partway through
                    ' reading keeps the rows already added but still returns False.
                    result = New List(Of InventoryWithPalletLocation)
                    success = True
                    While rdr.Read()
                        Dim inv As New Inventory
                        'PK Slot ItemID Location BINLocation PalletID Quantity RowVer
                        inv.pk = GetIntegerValue(rdr("pk"), -1)
                        inv.ItemID = GetStringValue(rdr("ItemID"), "", True)
                        inv.Location = GetStringValue(rdr("Location"), "", True)
                        inv.BINLocation = GetStringValue(rdr("BINLocation"), "", True)
                        ' Both tables supply a PalletID column, and reading by name takes the
                        ' first one in the select list, the inventory's.
                        inv.PalletID = GetStringValue(rdr("PalletID"), "", True)
                        inv.sQty = GetIntegerValue(rdr("Quantity"), -1)
                        inv.RowVer = GetRowversionValue(rdr("RowVer"), Nothing)

                        Dim palletLocation As New PalletLocation
                        'RecID FromLocation ToLocation PalletID State User Timestamp
                        palletLocation.RecId = GetIntegerValue(rdr("Rowid"), -1)
                        palletLocation.FromLocation = GetStringValue(rdr("FromLocation"), String.Empty, True)
                        palletLocation.ToLocation = GetStringValue(rdr("ToLocation"), String.Empty, True)
                        ' Taken from the inventory row rather than the joined row, so it is filled
                        ' even when no pallet location matched.
                        palletLocation.PalletID = inv.PalletID
                        palletLocation.State = GetStringValue(rdr("State"), "", True)
                        palletLocation.User = GetStringValue(rdr("User"), "", True)
                        palletLocation.TimeStamp = GetDateValue(rdr("TimeStamp"), DateTime.MinValue)

                        result.Add(New InventoryWithPalletLocation(inv, palletLocation))

                    End While
                End Using
            End Using
        Catch ex As Exception
            success = False
            errMsg = ex.Message
        End Try

        Return success
    End Function

#End Region
#Region "Activity"
    Public Function RetrieveIMSActivityRecord(AuthToken As String, sentID As String, sentBeginDate As Date, sentEndDate As Date, RetrieveGoal As String) As IMSActivityRecordListResponse Implements ICoreIMSService.RetrieveIMSActivityRecord
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()

        Dim myStation As StationMaster = Nothing
        Dim errMsg As String = String.Empty

        ' Starts as the general error and becomes a good result only when the station check on
        ' this connection passes.
        Dim result As New IMSActivityRecordListResponse(255, My.Resources.ServerErrMsg_GENERAL)

        Using conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If GalaxyTrackCoreService.TryGetStationOnConnection(conn, AuthToken, myStation) Then
                result.ClearError()
            Else
                result.SetError(myStation.ErrCode, myStation.ErrMsg)
            End If

            If Not result.IsError Then
                If LoadActivityRecords(conn, result.ActivityList, sentID, sentBeginDate, sentEndDate, RetrieveGoal, errMsg) Then

                    If result.ActivityList.Count = 0 Then
                        ' An empty activity result is reported with the same InventoryHasNoRecords
                        ' code and message that the inventory lookup uses.
                        result.SetError(ErrorCode.InventoryHasNoRecords, My.Resources.ServerErrMsg_InventoryHasNoRecords)
                    End If
                Else
                    result.SetError(ErrorCode.CustomError, errMsg)
                End If
            End If
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Builds the activity query from RetrieveGoal. It fills result and returns False with
    ''' errMessage set on an exception.
    ''' </summary>
    Private Function LoadActivityRecords(cn As SqlClient.SqlConnection, ByRef result As List(Of IMSActivityRecord), sentID As String, sentBeginDate As Date, sentEndDate As Date, RetrieveGoal As String, ByRef errMessage As String) As Boolean
        Dim success As Boolean = False
        Dim QueryText As String = ""

        ' RetrieveGoal picks a single filter. "TimeDate" filters by a date range, while "Slot",
        ' "Pallet", "ItemID" and "User" compare sentID against BinLoc, PalletID, ItemID or User.
        ' Any other value returns the whole table without parameters or ordering.
        If RetrieveGoal = "TimeDate" Then
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity] WHERE [TimeStamp] >= @begDate AND [TimeStamp] <= @endDate ORDER BY Slot"
        ElseIf RetrieveGoal = "Slot" Then
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity] WHERE [BinLoc] = @slotId ORDER BY Slot"
        ElseIf RetrieveGoal = "Pallet" Then
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity] WHERE [PalletID] = @slotId ORDER BY Slot"
        ElseIf RetrieveGoal = "ItemID" Then
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity] WHERE [ItemID] = @slotId ORDER BY Slot"
        ElseIf RetrieveGoal = "User" Then
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity] WHERE [User] = @slotId ORDER BY Slot"
        Else
            QueryText = "Select [RowID], [timestamp], [TransactionType], [Activity], [BinLoc], [PalletID], [ItemID], [Qty], [Comment], [User] FROM [IMSActivity]"
        End If

        Try
            Using comm As New SqlClient.SqlCommand(QueryText, cn)
                If RetrieveGoal = "TimeDate" Then
                    comm.Parameters.Clear()
                    comm.CommandText = QueryText

                    ' Only the date parts of the inputs are used. A begin value of 14:30 widens to
                    ' midnight of that day, and the end value becomes 23:59:59 of its own day, so
                    ' a range with equal begin and end dates covers that whole day.
                    comm.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@begDate", New DateTime(sentBeginDate.Year, sentBeginDate.Month, sentBeginDate.Day, 0, 0, 0), False))
                    comm.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@endDate", New DateTime(sentEndDate.Year, sentEndDate.Month, sentEndDate.Day, 23, 59, 59), False))

                ElseIf RetrieveGoal = "Slot" Or RetrieveGoal = "Pallet" Or RetrieveGoal = "ItemID" Or RetrieveGoal = "User" Then

                    comm.Parameters.Clear()
                    comm.CommandText = QueryText

                    ' The four ID-based filters share the single @slotId parameter, so sentID is
                    ' used the same way whichever column is chosen.
                    comm.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@slotId", sentID, 50, False))
                Else
                    comm.Parameters.Clear()
                    comm.CommandText = QueryText

                End If

                ' The list is created before the query runs. If the reader fails, the caller gets
                ' an empty or partial list rather than Nothing.
                result = New List(Of IMSActivityRecord)
                Using r As SqlClient.SqlDataReader = comm.ExecuteReader()
                    While r.Read()
                        Dim IMSActRec As New IMSActivityRecord
                        'rowid, timestamp, transactiontype, activity, slot, palletid, itemid, qty, comment, user
                        IMSActRec.RecordId = GetIntegerValue(r("RowID"), -1)
                        IMSActRec.Timestamp = GetDateValue(r("timestamp"), DateTime.MinValue)
                        IMSActRec.TransactionType = GetStringValue(r("TransactionType"), "", True)
                        IMSActRec.Activity = GetStringValue(r("Activity"), "", True)
                        IMSActRec.BINLocation = GetStringValue(r("BinLoc"), "", True)
                        IMSActRec.PalletID = GetStringValue(r("PalletID"), "", True)
                        IMSActRec.ItemID = GetStringValue(r("ItemID"), "", True)
                        IMSActRec.Quantity = GetIntegerValue(r("Qty"), -1)
                        IMSActRec.Comment = GetStringValue(r("Comment"), "", True)
                        IMSActRec.User = GetStringValue(r("User"), "", True)
                        result.Add(IMSActRec)
                    End While
                    ' Success is set only after every row has been read, so a failure while
                    ' reading leaves it False.
                    success = True
                End Using
            End Using
        Catch ex As Exception
            success = False
            errMessage = ex.Message
            ' The failure is logged here as well as returned to the caller in errMessage.
            RenleTro.Logger.AppLogger.LogMsg(LogLevel.Error, String.Format(My.Resources.ServerErrMsg_CUSTOMQUERYRECEIVEACTIVITY, ex.Message))
        End Try

        Return success
    End Function

    Public Function InsertIMSActivityRecord(AuthToken As String, ActData As IMSActivityRecord) As CoreResponse Implements ICoreIMSService.InsertIMSActivityRecord
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()

        Dim result As New CoreResponse(255, My.Resources.ServerErrMsg_GENERAL)
        Dim myStation As StationMaster = Nothing
        Dim errMsg As String = String.Empty

        Using conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If GalaxyTrackCoreService.TryGetStationOnConnection(conn, AuthToken, myStation) Then
                result.ClearError()
            Else
                result.SetError(myStation.ErrCode, myStation.ErrMsg)
            End If

            If Not result.IsError Then
                ' The result was already cleared by the station check, so a successful insert
                ' needs no further change.
                If InsertActivityRow(conn, ActData, errMsg) Then
                    'success
                Else
                    result.SetError(ErrorCode.CustomError, errMsg)
                End If
            End If
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Inserts record as a single IMSActivity row. Exceptions are caught and their message is
    ''' returned in errMsg.
    ''' </summary>
    Private Function InsertActivityRow(cn As SqlClient.SqlConnection, record As IMSActivityRecord, ByRef errMsg As String) As Boolean
        Dim success As Boolean = False

        ' RowID is not among the inserted columns, so its value comes from the database, and the
        ' record's RecordId is not used here.
        Using cmd As New SqlClient.SqlCommand("INSERT INTO [IMSActivity]" _
                                                & "([timestamp], [TransactionType], [Activity], [BINLoc], [PalletID], [ItemID], [Qty], [Comment], [User])" _
                                                & " VALUES " & "(@timestamp, @trantype, @Activity, @BINLoc, @PalletID, @ItemID, @Qty, @Comment, @User)", cn)

            Try
                ' Each value is bound as a parameter with the size given here, so a caller's text
                ' never becomes part of the SQL.
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@timestamp", record.Timestamp, False))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@trantype", record.TransactionType, 50, False))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@Activity", record.Activity, 50, False))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@BINLoc", record.BINLocation, 50, True))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@PalletID", record.PalletID, 50, True))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@ItemID", record.ItemID, 50, True))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@Qty", CStr(record.Quantity), Int32.MaxValue, True))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@Comment", record.Comment, 500, True))
                cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter("@User", record.User, 50, False))

                ' Success means exactly one row was inserted. Any other count returns False
                ' without touching errMsg, so the caller reports CustomError with the empty message it
                ' passed in.
                success = (cmd.ExecuteNonQuery() = 1)

            Catch ex As Exception
                ' Parameter building and execution share this Try, so a failure in either returns
                ' False with the exception message.
                success = False
                errMsg = ex.Message
            End Try
        End Using

        Return success
    End Function
#End Region

#End Region

    Public Function RetrieveLocData(AuthToken As String, sentSlotID As String, RetrieveGoal As String) As LocationListResponse Implements ICoreIMSService.RetrieveLocData
        Dim sw As Stopwatch = Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()

        ' Uses the same general-error start and station check as the other data methods, on the
        ' connection that is later passed to the loader.
        Dim result As New LocationListResponse(255, My.Resources.ServerErrMsg_GENERAL)
        Dim myStation As StationMaster = Nothing
        Dim errMsg As String = String.Empty

        Using conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())

            If GalaxyTrackCoreService.TryGetStationOnConnection(conn, AuthToken, myStation) Then
                result.ClearError()
            Else
                result.SetError(myStation.ErrCode, myStation.ErrMsg)
            End If

            If Not result.IsError Then
                ' sentSlotID and RetrieveGoal are passed through unchanged, and the loader's list
                ' is written straight into the response.
                If LoadSlotLocations(conn, result.LocationList, sentSlotID, RetrieveGoal, errMsg) Then

                    If result.LocationList.Count = 0 Then
                        ' A successful lookup with no locations is marked with the inventory
                        ' no-records code, like the other list methods.
                        result.SetError(ErrorCode.InventoryHasNoRecords, My.Resources.ServerErrMsg_InventoryHasNoRecords)
                    End If
                Else
                    result.SetError(ErrorCode.CustomError, errMsg)
                End If
            End If
        End Using

        Return result
    End Function

End Class
