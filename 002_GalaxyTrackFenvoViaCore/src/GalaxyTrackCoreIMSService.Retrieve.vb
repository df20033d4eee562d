' Serves the read side of an inventory service: slot locations for a location, product items by
' item or by pallet, pallet receipts, and pallet locations. Each public Retrieve method opens a
' connection and resolves the calling station from the authentication token. Only after that does
' it hand the connection and a list held in its response to a loader. The loaders run one stored
' procedure or query and fill the list through a ByRef argument. They return True when the query
' ran, even with no rows, or False with the exception message in errMsg. The public methods turn
' False into Database_Data_Not_Found and an empty list into Database_No_Items_Returned, while
' LoadSlotLocations keeps the same loader contract but is Shared and Friend and takes its
' connection from its caller.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports Westwind.Utilities

Partial Public Class GalaxyTrackCoreIMSService
    Implements ICoreIMSService
#Region "Retrieve Slot Locations for a given Location ID"
    ''' <summary>
    ''' Fills lst with slot locations for one location ID, choosing the stored procedure from
    ''' ActionType. Returns True when the query runs, even with no rows.
    ''' </summary>
    Friend Shared Function LoadSlotLocations(conn As SqlConnection, ByRef lst As List(Of SlotLocation), SentLocationID As String, ActionType As String, Optional ByRef errMsg As String = "") As Boolean
        Dim res As Boolean = False
        Dim sqlSB As String
        ' Each accepted ActionType maps to exactly one stored procedure. An unrecognised value
        ' returns False before lst or errMsg are touched, so that caller gets no message.
        If ActionType = GlobalFunctions.ActionType_LocationDeposit Then
            sqlSB = "dbo.spLowOrderPick_SlotLocationsForDeposit20"
        ElseIf ActionType = GlobalFunctions.ActionType_LocationPick Then
            sqlSB = "dbo.spLowOrderPick_SlotLocationsForPick20"
        ElseIf ActionType = "Substitute_Source" Then
            sqlSB = "dbo.spSubstitute_SlotLocationsForSource20"
        ElseIf ActionType = "Substitute_Destination" Then
            sqlSB = "dbo.spSubstitute_SlotLocationsForDestination20"
        ElseIf ActionType = "FTD" Then
            sqlSB = "dbo.spFallThroughDeposits_DepositSlots20"
        Else
            Return False
        End If

        ' lst is cleared before the query, so a failing ExecuteReader leaves the caller with
        ' Nothing rather than an earlier list. Once the reader opens, lst is a fresh empty list
        ' even if a later row throws.
        lst = Nothing
        Try
            Using sqlCmd As New SqlCommand(sqlSB, conn)
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SlotID", SentLocationID, 10, False))
                Using dr As SqlDataReader = sqlCmd.ExecuteReader
                    ' Rows are gathered in a SortedList keyed by SlotID. The result therefore
                    ' comes out in key order, with one entry per slot however many rows the
                    ' procedure returns for it.
                    Dim locs As New SortedList(Of String, SlotLocation)
                    lst = New List(Of SlotLocation)
                    While dr.Read
                        Dim entry As New SlotLocation
                        ' Deposit rows are read as one row per slot carrying the full location
                        ' fields. A second row with the same SlotID makes locs.Add throw, which
                        ' the Catch turns into False with that message.
                        If ActionType = GlobalFunctions.ActionType_LocationDeposit Then
                            entry.SlotID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotID"), "", True)
                            entry.Section = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SectionID"), "", True)
                            entry.Row = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("RowID"), "", True)
                            entry.Slot = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SubRowID"), "", True)
                            entry.Level = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("LevelID"), "", True)
                            entry.SlotType = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotType"), "", True)
                            locs.Add(entry.SlotID, entry)
                        ElseIf ActionType = GlobalFunctions.ActionType_LocationPick Or ActionType = "Substitute_Destination" Then
                            entry.SlotID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotID"), String.Empty, True)
                            If locs.ContainsKey(entry.SlotID) Then
                                locs(entry.SlotID).ReservedProducts.Add(RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), String.Empty, True))
                            Else
                                entry.SlotID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotID"), "", True)
                                entry.Section = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SectionID"), "", True)
                                entry.Row = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("RowID"), "", True)
                                entry.Slot = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SubRowID"), "", True)
                                entry.Level = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("LevelID"), "", True)
                                entry.SlotType = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotType"), "", True)
                                entry.ReservedProducts.Add(RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), String.Empty, True))
                                locs.Add(entry.SlotID, entry)
                            End If

                        ElseIf ActionType = "Substitute_Source" Or ActionType = "FTD" Then
                            entry.SlotID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("SlotID"), String.Empty, True)
                            If locs.ContainsKey(entry.SlotID) Then
                                locs(entry.SlotID).ReservedProducts.Add(RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), String.Empty, True))
                            Else
                                entry.ReservedProducts.Add(RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), String.Empty, True))
                                locs.Add(entry.SlotID, entry)
                            End If
                        End If
                    End While 'DataReader
                    ' res turns True only after every row has been read. An empty result therefore
                    ' still returns True, with an empty list.
                    res = True
                    lst.AddRange(locs.Values)
                End Using 'SqlDataReader
            End Using 'SqlCommand
        Catch sqlEx As Exception
            res = False
            errMsg = sqlEx.Message
        End Try
        Return res
    End Function
#End Region
#Region "Retrieve Item Data for a given Item ID"
    ''' <summary>
    ''' Looks up product items in one of two ways. For a deposit goal it uses the item ID; when
    ''' RetrieveGoal is "Multiple_Products" it treats SentItemID as a pallet ID and lists each item
    ''' returned for that pallet.
    ''' </summary>
    Public Function RetrieveItemData(AuthToken As String, SentItemID As String, RetrieveGoal As String) As ProductItemListResponse Implements ICoreIMSService.RetrieveItemData
        Dim timer As Stopwatch = System.Diagnostics.Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        ' The response starts in an error state and is cleared only when the token resolves to a
        ' station, so no query runs for a caller whose token fails.
        Dim res As New ProductItemListResponse(ErrorCode.Invalid_Application_Parameter, CMN_ERR_INIT)
        Dim station As StationMaster = Nothing
        Dim blnFound As Boolean = False
        Dim errMsg As String = String.Empty
        Using sqlConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            'Get Station from Authentication Token
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(sqlConn, AuthToken, station) Then
                ' station carries the failure code and message when the token check fails.
                res.SetError(station.ErrCode, station.ErrMsg)
            Else
                res.ClearError()
            End If
            If Not res.IsError Then
                ' Any RetrieveGoal other than "Multiple_Products" goes to the goal lookup, which
                ' accepts only the deposit action type. A pick goal, for instance, comes back
                ' False with the "incorrectly" message and ends as Database_Data_Not_Found.
                If RetrieveGoal <> "Multiple_Products" Then
                    blnFound = LoadProductItemsByGoal(sqlConn, res.ProductItemList, SentItemID, RetrieveGoal, errMsg)
                Else
                    blnFound = LoadAllProductItems(sqlConn, res.ProductItemList, SentItemID, errMsg)
                End If
                ' False means the query failed (or, for the goal lookup, an unknown action type);
                ' a query with no rows returns True with an empty list.
                If Not blnFound Then
                    res.SetError(ErrorCode.Database_Data_Not_Found, errMsg)
                    ' Returning from inside the Using block still disposes the connection before
                    ' the response leaves.
                    Return res
                End If
                ' A query that ran but found nothing is reported as Database_No_Items_Returned.
                ' Otherwise the cleared response carries the filled list.
                If res.ProductItemList.Count = 0 Then
                    res.SetError(ErrorCode.Database_No_Items_Returned, CMN_ERR_NO_ITEMS)
                End If
            End If
        End Using
        Return res
    End Function
    Private Function LoadProductItemsByGoal(conn As SqlConnection, ByRef lst As List(Of ProductItem), SentItemID As String, ActionType As String, Optional ByRef errMsg As String = "") As Boolean
        Dim res As Boolean = False
        Dim sqlSB As String
        If ActionType = GlobalFunctions.ActionType_LocationDeposit Then
            sqlSB = My.Resources.GetItemMaster
        Else
            errMsg = $"You are using Action Type ({ActionType}) incorrectly"
            Return False
        End If

        ' As in slot loading, a failing ExecuteReader leaves lst as Nothing. RetrieveItemData
        ' returns on False before it counts the list.
        lst = Nothing
        Try
            Using sqlCmd As New SqlCommand(sqlSB, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ItemID", SentItemID, 50, True))
                Using dr As SqlDataReader = sqlCmd.ExecuteReader
                    lst = New List(Of ProductItem)
                    While dr.Read
                        Dim entry As New ProductItem
                        ' This test always passes here, because every other action type returned
                        ' before the query.
                        If ActionType = GlobalFunctions.ActionType_LocationDeposit Then
                            entry.Item = New ItemMaster With {
                             .ItemID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), "", True),
                             .Description = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Description"), "", True),
                             .Source = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Source"), "", True)
                         }
                        End If
                        lst.Add(entry)
                    End While 'DataReader
                    ' Reached only after the reader is exhausted, so zero rows still give True and
                    ' an empty list.
                    res = True
                End Using 'SqlDataReader
            End Using 'SqlCommand
        Catch sqlEx As Exception
            res = False
            errMsg = sqlEx.Message
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Unlike the other loaders, this one never resets lst. Rows are appended to whatever list the
    ''' caller passes in, here res.ProductItemList.
    ''' </summary>
    Private Function LoadAllProductItems(conn As SqlConnection, ByRef lst As List(Of ProductItem), SentItemID As String, Optional ByRef errMsg As String = "") As Boolean
        Dim res As Boolean = False
        Dim sqlSB As String

        sqlSB = "dbo.spItems_ItemIDForPallet20"

        Try
            Using sqlCmd As New SqlCommand(sqlSB, conn)
                sqlCmd.CommandType = CommandType.StoredProcedure
                ' The caller's ID is bound as @PalletID, so on this path it names a pallet, and
                ' one ProductItem is produced per row returned.
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", SentItemID, 50, True))
                ' res is set before the query, so a run with no rows still returns True. Any
                ' exception from ExecuteReader or while reading resets it to False in the Catch.
                res = True
                Using dr As SqlDataReader = sqlCmd.ExecuteReader
                    While dr.Read
                        Dim entry As New ProductItem
                        With entry
                            .Item = New ItemMaster With {
                            .ItemID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("ItemID"), "", True),
                            .Description = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Description"), "", True),
                            .Source = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Source"), "", True)
                        }
                            ' Each entry carries both the item and one unit of measure. -1 is the
                            ' default handed to the getters for umKey and the conversion factor.
                            .ItemUM = New ItemUnitMeasure With {
                            .umKey = RenleTro.Data.SqlConnectionManager.GetLongValue(dr("umKey"), -1),
                            .UnitOfMeasure = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("UnitOfMeasure"), "", True),
                            .conversionFactor = RenleTro.Data.SqlConnectionManager.GetIntegerValue(dr("ConversionFactor"), -1),
                            .Barcode = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Barcode"), "", True)
                        }
                        End With
                        lst.Add(entry)
                    End While 'DataReader
                End Using 'SqlDataReader
            End Using 'SqlCommand
        Catch sqlEx As Exception
            res = False
            errMsg = sqlEx.Message
        End Try
        Return res
    End Function
#End Region
#Region "Retrieve Pallet Receipt for a given Pallet ID"
    ''' <summary>
    ''' Follows the same flow as RetrieveItemData: token check first, then the receipt loader, then
    ''' its outcome mapped to error codes.
    ''' </summary>
    Public Function RetrieveReceiptData(AuthToken As String, SentPalletID As String) As PalletReceiptListResponse Implements ICoreIMSService.RetrieveReceiptData
        Dim timer As Stopwatch = System.Diagnostics.Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim res As New PalletReceiptListResponse(ErrorCode.Invalid_Application_Parameter, CMN_ERR_INIT)
        Dim station As StationMaster = Nothing
        Dim errMsg As String = String.Empty
        Using sqlConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            'Get Station from Authentication Token
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(sqlConn, AuthToken, station) Then
                res.SetError(station.ErrCode, station.ErrMsg)
            Else
                res.ClearError()
            End If
            If Not res.IsError Then
                ' True with zero receipts becomes Database_No_Items_Returned. False becomes
                ' Database_Data_Not_Found with the loader's exception message.
                If LoadPalletReceipts(sqlConn, res.PalletReceiptList, SentPalletID, errMsg) Then
                    If res.PalletReceiptList.Count = 0 Then
                        res.SetError(ErrorCode.Database_No_Items_Returned, CMN_ERR_NO_ITEMS)
                        Return res
                    End If
                Else
                    res.SetError(ErrorCode.Database_Data_Not_Found, errMsg)
                End If
            End If
        End Using
        Return res
    End Function
    Private Function LoadPalletReceipts(conn As SqlConnection, ByRef lst As List(Of PalletReceipt), SentPalletID As String, Optional ByRef errMsg As String = "") As Boolean
        Dim res As Boolean = False
        Dim sqlSB As String
        ' Only Nothing selects the open-pallet procedure; an empty string still goes to the
        ' single-pallet procedure. The @PalletID parameter is added in both cases.
        If SentPalletID IsNot Nothing Then
            sqlSB = "dbo.spPallets_GetPalletData20"
        Else
            sqlSB = "dbo.spPallets_GetOpenPalletData20"
        End If

        lst = Nothing
        Try
            Using sqlCmd As New SqlCommand(sqlSB, conn)
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@PalletID", SentPalletID, 50, True))
                ' res and an empty list are both set before ExecuteReader. A failure there
                ' therefore returns False with an empty list rather than Nothing.
                res = True
                lst = New List(Of PalletReceipt)
                Using dr As SqlDataReader = sqlCmd.ExecuteReader
                    While dr.Read
                        Dim entry As New PalletReceipt
                        entry.PalletID = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("PalletID"), "", True)
                        entry.PONumber = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("PONumber"), "", True)
                        entry.Vendor = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("Vendor"), "", True)
                        ' -1 for PutAway and Date.MinValue for TimeStamp are the defaults passed
                        ' to the getters for these columns.
                        entry.PutAway = RenleTro.Data.SqlConnectionManager.GetIntegerValue(dr("PutAway"), -1)
                        entry.User = RenleTro.Data.SqlConnectionManager.GetStringValue(dr("User"), "", True)
                        entry.TimeStamp = RenleTro.Data.SqlConnectionManager.GetDateValue(dr("TimeStamp"), Date.MinValue)
                        lst.Add(entry)
                        res = True
                    End While 'DataReader
                End Using 'SqlDataReader
            End Using 'SqlCommand
        Catch sqlEx As Exception
            res = False
            errMsg = sqlEx.Message
        End Try
        Return res
    End Function
#End Region
#Region "Retrieve Pallet Location for a given Pallet ID"
    ''' <summary>
    ''' Resolves the station from the token, then asks QueryPalletLocations for locations matching
    ''' SentID under SearchCriteria. False becomes Database_Data_Not_Found and an empty list becomes
    ''' Database_No_Items_Returned.
    ''' </summary>
    Public Function RetrievePalletLocData(AuthToken As String, SentID As String, SearchCriteria As String) As PalletLocationListResponse Implements ICoreIMSService.RetrievePalletLocData
        Dim timer As Stopwatch = System.Diagnostics.Stopwatch.StartNew
        GalaxyTrackCoreService.GetClientAddress()
        Dim res As New PalletLocationListResponse(ErrorCode.Invalid_Application_Parameter, CMN_ERR_INIT)
        Dim station As StationMaster = Nothing
        Dim errMsg As String = String.Empty
        Using sqlConn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            'Get Station from Authentication Token
            If Not GalaxyTrackCoreService.TryGetStationOnConnection(sqlConn, AuthToken, station) Then
                res.SetError(station.ErrCode, station.ErrMsg)
            Else
                res.ClearError()
            End If
            If Not res.IsError Then
                If QueryPalletLocations(sqlConn, res.PalletLocationList, SentID, SearchCriteria, errMsg) Then
                    If res.PalletLocationList.Count = 0 Then
                        res.SetError(ErrorCode.Database_No_Items_Returned, CMN_ERR_NO_ITEMS)
                        Return res
                    End If
                Else
                    res.SetError(ErrorCode.Database_Data_Not_Found, errMsg)
                End If
            End If
        End Using
        Return res
    End Function
#End Region
End Class
