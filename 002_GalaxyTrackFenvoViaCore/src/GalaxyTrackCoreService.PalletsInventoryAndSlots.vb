Option Strict On
Option Explicit On

Imports System.ServiceModel

Imports RenleTro.Data
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Partial Public Class GalaxyTrackCoreIMSService
    Implements IMS.ICoreIMSService

    ''' <summary>
    ''' Looks up pallet moves by SearchField; any SearchField other than "ToLocation", "PalletID" or
    ''' "" returns False at once and leaves ErrorMsg untouched.
    ''' </summary>
    Private Function QueryPalletLocations(ByVal Conn As SqlClient.SqlConnection, ByRef Data As List(Of IMS.PalletLocation), ByVal SearchValue As String, ByVal SearchField As String, ByRef ErrorMsg As String) As Boolean
        Dim result As Boolean = False
        Dim cmdText As String
        If SearchField = "ToLocation" Then
            cmdText = "select * from dbo.IMSPalletLocation where ToLocation = @SlotID"
        ElseIf SearchField = "PalletID" Then
            cmdText = "select * from dbo.IMSPalletLocation where PalletID = @SlotID"
        ElseIf SearchField = "" Then
            cmdText = "select * from dbo.IMSPalletLocation"
        Else
            Return False
        End If

        Try
            Using cm As New SqlClient.SqlCommand(cmdText, Conn)
                ' The same parameter name and value are bound whichever search field was chosen.
                cm.Parameters.Add(AsSqlParameter("@SlotID", SearchValue, 50, True))
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    Dim cu As IMS.PalletLocation

                    While dr.Read
                        cu = New IMS.PalletLocation
                        cu.PalletID = GetStringValue(dr.Item("PalletID"), "", True)
                        cu.FromLocation = GetStringValue(dr.Item("FromLocation"), "", True)
                        cu.ToLocation = GetStringValue(dr.Item("ToLocation"), "", True)
                        cu.State = GetStringValue(dr.Item("State"), "", True)
                        cu.User = GetStringValue(dr.Item("User"), "", True)
                        cu.TimeStamp = GetDateValue(dr.Item("Timestamp"), DateTime.MinValue)
                        ' Rows are added to the caller's list, which is not created here, so Data
                        ' must already be non-null.
                        Data.Add(cu)
                    End While
                    ' Zero rows still return True, with nothing added to Data.
                    result = True
                End Using
            End Using
        Catch ex As Exception
            result = False
            ErrorMsg = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns every pallet move. The response starts as a general failure and is cleared only when
    ''' the token check succeeds.
    ''' </summary>
    Public Function RetrievePalletLocHistData(ByVal AuthToken As String) As IMS.PalletLocationListResponse Implements IMS.ICoreIMSService.RetrievePalletLocHistData
        Dim s As Stopwatch = Stopwatch.StartNew()
        GalaxyTrackCoreService.GetClientAddress()
        Dim Response As New IMS.PalletLocationListResponse(ErrorCode.Unsuccessful, "Process was unsuccessful. General error.")
        Dim SM As StationMaster = Nothing
        Dim sErrorMsg As String = String.Empty
        Using Conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            ' On failure SM's error code and message are copied, so SM must be set even when the
            ' check fails. Conn is not opened in this method.
            If GalaxyTrackCoreService.TryGetStationOnConnection(Conn, AuthToken, SM) Then
                Response.ClearError()
            Else
                Response.SetError(SM.ErrCode, SM.ErrMsg)
            End If

            If Not Response.IsError Then
                ' The list is a property passed ByRef, so VB copies the list assigned inside the
                ' call back into the response.
                If ReadAllPalletLocations(Conn, Response.PalletLocationList, sErrorMsg) Then
                    ' The reader reports success for zero rows, and the empty list becomes
                    ' NoDataFound here.
                    If Response.PalletLocationList.Count = 0 Then
                        Response.SetError(ErrorCode.NoDataFound, "No Data Found")
                    End If
                Else
                    Response.SetError(ErrorCode.SystemException, sErrorMsg)
                End If
            End If
        End Using
        Return Response
    End Function

    ''' <summary>
    ''' Returns True for an empty table. ErrorMsg is set only when an exception is caught.
    ''' </summary>
    Private Function ReadAllPalletLocations(ByVal Conn As SqlClient.SqlConnection,
                                           ByRef PalletLocHistData As List(Of IMS.PalletLocation), ByRef ErrorMsg As String) As Boolean
        Dim bReturnValue As Boolean = False
        PalletLocHistData = Nothing

        Try
            Using command As New SqlClient.SqlCommand("select * from dbo.PalletLocHist", Conn)
                ' The list is created before the query runs, so a failed query leaves the caller
                ' an empty list rather than Nothing.
                PalletLocHistData = New List(Of IMS.PalletLocation)
                bReturnValue = True
                Using dr As SqlClient.SqlDataReader = command.ExecuteReader
                    Dim cu As IMS.PalletLocation

                    While dr.Read
                        cu = New IMS.PalletLocation
                        cu.PalletID = GetStringValue(dr.Item("PalletID"), "", True)
                        cu.FromLocation = GetStringValue(dr.Item("FromLocation"), "", True)
                        cu.ToLocation = GetStringValue(dr.Item("ToLocation"), "", True)
                        cu.State = GetStringValue(dr.Item("State"), "", True)
                        cu.User = GetStringValue(dr.Item("User"), "", True)
                        cu.TimeStamp = GetDateValue(dr.Item("Timestamp"), DateTime.MinValue)
                        PalletLocHistData.Add(cu)
                    End While
                End Using
            End Using
        Catch ex As Exception
            bReturnValue = False
            ErrorMsg = ex.Message
        End Try

        Return bReturnValue
    End Function

    Public Function RetrieveInventoryData(ByVal AuthToken As String, ByVal SentPalletID As String, ByVal SentBINLocation As String) As IMS.InventoryListResponse Implements IMS.ICoreIMSService.RetrieveInventoryData
        Dim s As Stopwatch = Stopwatch.StartNew()
        GalaxyTrackCoreService.GetClientAddress()

        Dim Response As New IMS.InventoryListResponse(ErrorCode.Unsuccessful, "Process was unsuccessful. General error.")
        Dim SM As StationMaster = Nothing
        Dim ErrorMsg As String = String.Empty

        Using Conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

            If GalaxyTrackCoreService.TryGetStationOnConnection(Conn, AuthToken, SM) Then
                Response.ClearError()
            Else
                Response.SetError(SM.ErrCode, SM.ErrMsg)
            End If

            If Not Response.IsError Then

                If ReadInventory(Conn, Response.InventoryList, SentPalletID, SentBINLocation, ErrorMsg) Then

                    If Response.InventoryList.Count = 0 Then
                        Response.SetError(ErrorCode.NoDataFound, "No Data Found")
                    End If
                Else
                    Response.SetError(ErrorCode.SystemException, ErrorMsg)
                End If
            End If
        End Using
        Return Response
    End Function

    ''' <summary>
    ''' Only a Nothing SentBINLocation selects by pallet; an empty string still filters by location.
    ''' </summary>
    Private Function ReadInventory(ByVal Conn As SqlClient.SqlConnection, ByRef Data As List(Of IMS.Inventory), ByVal SentPalletID As String, ByVal SentBINLocation As String, ByRef ErrorMsg As String) As Boolean
        Dim result As Boolean = False
        Dim cmdText As String
        If SentBINLocation Is Nothing Then
            cmdText = "select [pk], [ItemID], [Location], [BINLocation], [PalletID], [Qty], [rowver] from dbo.Inventory where PalletID = @PalletID"
        Else
            ' The BIN value is matched against the Location column, not BINLocation.
            cmdText = "select [pk], [ItemID], [Location], [BINLocation], [PalletID], [Qty], [rowver] from dbo.Inventory where Location = @Location"
        End If

        Data = Nothing
        Try
            Using cm As New SqlClient.SqlCommand(cmdText, Conn)

                ' This must test the same condition as the query choice above, or the bound
                ' parameter won't match the SQL text.
                If SentBINLocation Is Nothing Then
                    cm.Parameters.Add(AsSqlParameter("@PalletID", SentPalletID, 50, True))
                Else
                    cm.Parameters.Add(AsSqlParameter("@Location", SentBINLocation, 50, True))
                End If

                Data = New List(Of IMS.Inventory)
                result = True
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    Dim cu As IMS.Inventory

                    While dr.Read
                        cu = New IMS.Inventory
                        ' -1 marks a null pk; Qty below uses the same default.
                        cu.pk = GetIntegerValue(dr.Item("pk"), -1)
                        cu.ItemID = GetStringValue(dr.Item("ItemID"), "", True)
                        cu.Location = GetStringValue(dr.Item("Location"), "", True)
                        cu.BINLocation = GetStringValue(dr.Item("BINLocation"), "", True)
                        cu.PalletID = GetStringValue(dr.Item("PalletID"), "", True)
                        cu.sQty = GetIntegerValue(dr.Item("Qty"), -1)
                        cu.RowVer = GetRowversionValue(dr.Item("rowver"), Nothing)
                        Data.Add(cu)
                    End While
                End Using
            End Using
        Catch ex As Exception
            result = False
            ErrorMsg = ex.Message
        End Try

        Return result
    End Function

    Public Function RetrieveRowVerData(ByVal AuthToken As String, ByVal SentPK As String) As IMS.InventoryResponse Implements IMS.ICoreIMSService.RetrieveRowVerData
        Dim s As Stopwatch = Stopwatch.StartNew()
        GalaxyTrackCoreService.GetClientAddress()

        Dim Response As New IMS.InventoryResponse(ErrorCode.Unsuccessful, "Process was unsuccessful. General error.")
        Dim SM As StationMaster = Nothing

        Using Conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

            If GalaxyTrackCoreService.TryGetStationOnConnection(Conn, AuthToken, SM) Then
                Response.ClearError()
            Else
                Response.SetError(SM.ErrCode, SM.ErrMsg)
            End If

            If Not Response.IsError Then
                Try
                    Using cm As New SqlClient.SqlCommand("select * from dbo.Inventory where pk = @pk", Conn)
                        ' SentPK is bound as a string of size Integer.MaxValue, not as an integer.
                        cm.Parameters.Add(AsSqlParameter("@pk", SentPK, Integer.MaxValue, True))

                        Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                            ' Only the first row is read; a pk with no row gives NoDataFound.
                            If dr.Read Then

                                Dim cu As New IMS.Inventory
                                cu.pk = GetIntegerValue(dr.Item("pk"), -1)
                                cu.ItemID = GetStringValue(dr.Item("ItemID"), "", True)
                                cu.Location = GetStringValue(dr.Item("Location"), "", True)
                                cu.BINLocation = GetStringValue(dr.Item("BINLocation"), "", True)
                                cu.PalletID = GetStringValue(dr.Item("PalletID"), "", True)
                                cu.sQty = GetIntegerValue(dr.Item("Qty"), -1)
                                cu.RowVer = GetRowversionValue(dr.Item("rowver"), Nothing)
                                Response.InventoryItem = cu

                            Else
                                Response.SetError(ErrorCode.NoDataFound, "No Data Found")
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                    ' Reader and SQL errors are caught here and returned as SystemException with
                    ' the exception text.
                    Response.SetError(ErrorCode.SystemException, ex.Message)
                End Try
            End If
        End Using

        Return Response
    End Function

    Public Function InsertSlotLocation(ByVal AuthToken As String, ByVal Slot As IMS.SlotLocation) As CoreResponse Implements IMS.ICoreIMSService.InsertSlotLocation
        Dim s As Stopwatch = Stopwatch.StartNew()
        GalaxyTrackCoreService.GetClientAddress()

        Dim Response As New CoreResponse(ErrorCode.Unsuccessful, "Process was unsuccessful. General error.")
        Dim SM As StationMaster = Nothing
        Dim ErrorMessage As String = String.Empty

        Using Conn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)

            If GalaxyTrackCoreService.TryGetStationOnConnection(Conn, AuthToken, SM) Then
                Response.ClearError()
            Else
                Response.SetError(SM.ErrCode, SM.ErrMsg)
            End If

            If Not Response.IsError Then
                ' The slot and its products run as separate statements with no transaction, so if
                ' the products fail the slot row stays in place.
                If InsertSlot(Conn, Slot, ErrorMessage) Then
                    ' Success is the empty branch: the response keeps the cleared state from the
                    ' token check.
                    If InsertReservedProducts(Conn, Slot, ErrorMessage) Then

                    Else
                        Response.SetError(ErrorCode.SystemException, ErrorMessage)
                    End If
                Else
                    Response.SetError(ErrorCode.SystemException, ErrorMessage)
                End If
            End If
        End Using
        Return Response
    End Function

    Private Function InsertSlot(ByVal Conn As SqlClient.SqlConnection, ByVal Slot As IMS.SlotLocation, ByRef ErrorMsg As String) As Boolean
        Dim result As Boolean = False
        Dim cmdText As String = "insert into dbo.[SlotLocations] ([SlotID], [Section], [Row], [Slot], [Level], [SlotType]) values (@SlotID, @Section, @Row, @Slot, @Level, @SlotType)"
        Try
            Using command As New SqlClient.SqlCommand(cmdText, Conn)
                command.Parameters.Add(AsSqlParameter("@SlotID", Slot.SlotID, 10, True))
                command.Parameters.Add(AsSqlParameter("@Section", Slot.Section, 10, True))
                command.Parameters.Add(AsSqlParameter("@Row", Slot.Row, 10, True))
                command.Parameters.Add(AsSqlParameter("@Slot", Slot.Slot, 10, True))
                command.Parameters.Add(AsSqlParameter("@Level", Slot.Level, 10, True))
                command.Parameters.Add(AsSqlParameter("@SlotType", Slot.SlotType, 10, True))
                Dim cnt As Integer = command.ExecuteNonQuery
                ' Succeeds only when exactly one row is inserted.
                result = (cnt = 1)
            End Using
        Catch ex As Exception
            result = False
            ErrorMsg = ex.Message
        End Try

        Return result
    End Function

    Private Function InsertReservedProducts(ByVal Conn As SqlClient.SqlConnection, ByVal Slot As IMS.SlotLocation, ByRef ErrorMsg As String) As Boolean
        ' Starts True so an empty ReservedProducts list counts as success. A Nothing list throws
        ' inside the Try and returns False.
        Dim result As Boolean = True
        Dim cmdText As String = "insert into dbo.[SlotLocationDetails] ([SlotID], [ItemID]) values (@SlotID, @ItemID)"

        Try
            Using cm As New SqlClient.SqlCommand(cmdText, Conn)
                For Each d As String In Slot.ReservedProducts
                    ' The command is reused, so without this each pass would add a second @SlotID
                    ' and @ItemID.
                    cm.Parameters.Clear() ' Clear parameters.
                    cm.Parameters.Add(AsSqlParameter("@SlotID", Slot.SlotID, 10, True))
                    cm.Parameters.Add(AsSqlParameter("@ItemID", d, 50, True))
                    ' Each product is a separate insert; a failure partway keeps the rows already
                    ' written.
                    cm.ExecuteNonQuery()
                Next
            End Using
        Catch ex As Exception
            result = False
            ErrorMsg = ex.Message
        End Try

        Return result
    End Function
End Class
