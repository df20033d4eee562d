' Handles the calls a workstation makes to the core service. A station logs in with its machine
' code and receives a new GUID auth token, which is stored on its station record. It then passes
' that token to log off, fetch users, report its status or pull sales orders to pick. Each call
' opens its own GalaxyTrack SQL connection, resolves the station, and raises
' ClientConnectionChanged, ClientTransactionReceived or ClientStatusUpdate so listeners can follow
' station activity. Sales orders come from the Sage 500 database, are matched by SOKey against
' GalaxyTrack order rows, and are then filtered by status.
Imports LogicNP.CryptoLicensing
Imports RenleTro
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports MimeKit
Imports MailKit.Net
Imports MailKit
Imports MailKit.Net.Smtp
Imports MimeKit.Text
Imports System.Threading

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService
#Region "Events"

#End Region
    ''' <summary>
    ''' Logs a station in by machine code. CurrentUser is filled only when the station's earlier
    ''' session is still recent enough to resume. Otherwise it is left as the caller passed it.
    ''' </summary>
    Friend Shared Function AuthenticateImsStation(ByVal MachineCode As String, ByRef CurrentUser As UserRecord) As CoreAuthResponse
        Dim Timer = Stopwatch.StartNew
        Dim IPAddress = GetClientAddress()
        ' The response starts as UnknownError and is cleared only on the success path, so any
        ' early exit reports a failure.
        Dim _resp As New CoreAuthResponse(ErrorCode.UnknownError, "Unknown Failure Occured in the GalaxyTrackCoreService.Login function")
        If String.IsNullOrWhiteSpace(MachineCode) Then
            _resp.SetError(ErrorCode.InvalidRequest, "Valid Machine Code was not Provided in the GalaxyTrackCoreService.Login function")
            ' A blank machine code skips the database entirely and jumps past the Try block to
            ' timing and logging.
            GoTo Finish
        End If

        Dim sql As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        Try
            If OpenConnection(sql) = False Then
                _resp.SetError(ErrorCode.DatabaseError, "Unable to Open DB Connection")
                GoTo Done1
            End If
            ' ReadStation reports a lookup failure through IsError and ErrCode rather than by
            ' returning Nothing. An unknown machine code (MachineCodeError) is the only case that
            ' gets a warning log.
            Dim _st As StationMaster = ReadStation(sql, MachineCode)
            If _st.IsError Then
                If _st.ErrCode = ErrorCode.MachineCodeError Then
                    _resp.SetError(_st.ErrCode, _st.ErrMsg)
                    AppLogger.LogMsg(LogLevel.Warning, "GalaxyTrackCoreService.Login: Machine {0} attempted to login but was not found in the system and was denied access.", IPAddress, MachineCode)
                Else
                    _resp.SetError(_st.ErrCode, _st.ErrMsg)
                End If
            Else
                ' A station row without a license key is rejected before CryptoLicense is
                ' constructed.
                If String.IsNullOrEmpty(_st.LicenseKey) Then
                    _resp.SetError(ErrorCode.MachineCodeError, "GalaxyTrackCoreService.Login - Customer does not have a valid license key,")
                    GoTo Done
                End If
                Dim lic As New CryptoLicense(_st.LicenseKey, "<CRYPTOLICENSING_VALIDATION_KEY>")
                ' Access is granted in three cases: the machine code equals the code embedded in
                ' the license, the key equals a fixed master value, or the machine code with a
                ' fixed suffix appended equals the embedded code. Any other case is logged and
                ' denied.
                If MachineCode = lic.MachineCodeAsString Or _st.LicenseKey = "<MASTER_LICENSE_KEY>" Or (MachineCode & "4364") = lic.MachineCodeAsString Then
                    AppLogger.LogMsg(LogLevel.Info, "GalaxyTrackCoreService.Login: Station {0} logged in | LicenseKey:{1}", IPAddress, MachineCode, _st.LicenseKey)
                    Dim ts As TimeSpan = Date.Now.Subtract(_st.AuthTimestamp)
                    AppLogger.LogMsg(LogLevel.Info, "GalaxyTrackCoreService.Login: Station.AuthToken:{0} UserLoggedIn:{1} TSHours:{2:n2}", If(String.IsNullOrEmpty(_st.AuthToken), "(none)", "(set)"), _st.UserLoggedIn, ts.Hours)
                    ' This resumes the prior user only if a token exists, a user id is set and the
                    ' last authentication was at most two hours ago. For example, 1.5 TotalHours
                    ' loads the user, while 2.5 does not.
                    If _st.AuthToken IsNot Nothing And _st.UserLoggedIn > 0 And ts.TotalHours <= 2 Then
                        LoadUserRecord(sql, _st.UserLoggedIn, CurrentUser)
                    End If

                    _resp.ClearError()
                    ' Every successful login issues a new token, which replaces the one stored on
                    ' the station, so older tokens stop resolving.
                    _resp.AuthToken = System.Guid.NewGuid().ToString()
                    _resp.StationName = _st.Name
                    _st.AuthTimestamp = Date.Now
                    _st.IPAddress = IPAddress
                    _st.AuthToken = _resp.AuthToken
                    ' If saving the token fails, the response is flipped back to an error even
                    ' though AuthToken has already been filled in.
                    If UpdateImsAuthToken(sql, _st) = False Then
                        _resp.SetError(ErrorCode.DatabaseError, "Error Occurred while updating Station Master - GalaxyTrackCoreService.Login")
                    End If
                Else
                    AppLogger.LogMsg(LogLevel.Warning, "GalaxyTrackCoreService.Login: License Key Mismatch {0} did not match Client {1} attempted to Login - Denied Access", IPAddress, MachineCode, _st.LicenseKey)
                    _resp.SetError(ErrorCode.LicenseInvalidError, "License Key Machine Code Mismatch")
                End If
            End If

' This point is reached after the license checks, including a missing key. The connected flag
' reflects only whether the station row was read, not whether the license passed.
Done:
            RaiseEvent ClientConnectionChanged(_st, Not _st.IsError)
' A failed connection jumps here, so no connection-change event is raised for it.
Done1:

        Finally
            If sql IsNot Nothing Then sql.Dispose()
        End Try
' Both the early exit for a blank machine code and the normal path end here, so every call logs
' its elapsed time.
Finish:
        Timer.Stop()

        AppLogger.LogMsg(LogLevel.Info, "GalaxyTrackCoreService.Login: Station {0} Status {1} Execution {2} ms", IPAddress, MachineCode, Timer.ElapsedMilliseconds.ToString())
        Return _resp
    End Function

    Public Sub StationLogOff(AuthToken As String) Implements ICoreService.StationLogOff
        LogOffStation(AuthToken)
    End Sub
    ''' <summary>
    ''' Logging off has no response, so every failure except ClearAuthToken exits without logging:
    ''' server not ready, connection failure, or a token that resolves to no station.
    ''' </summary>
    Friend Shared Sub LogOffStation(ByVal AuthToken As String)

        If IsServerReady = False Then Exit Sub
        Dim IPAddress = GetClientAddress()
        Dim _station As StationMaster = Nothing

        Using sql As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(sql) = False Then Exit Sub
            _station = GetStationMaster(sql, AuthToken)
            If _station Is Nothing Then Exit Sub
            If _station.IsError Then Exit Sub
            If ClearAuthToken(sql, _station) = False Then
                AppLogger.LogMsg(LogLevel.Error, "Unable to find station with code {0} in the GalaxyTrackCoreService.LogOff function for station update", _station.ToString())
            End If
            ' The disconnect event is raised even when clearing the token failed.
            RaiseEvent ClientConnectionChanged(_station, False)
        End Using

    End Sub
    ''' <summary>
    ''' If GetStationMaster returns Nothing, the response keeps its initial UnknownError. Leaving
    ''' the Using block through GoTo still disposes the connection.
    ''' </summary>
    Public Function GetUserList(AuthToken As String) As UserListResponse Implements ICoreService.GetUserList
        Dim Timer = Stopwatch.StartNew
        Dim IPAddress = GetClientAddress()
        Dim _resp As New UserListResponse(ErrorCode.UnknownError, "Unknown Failure Occured in the GalaxyTrackCoreService.GetUserList function")
        Dim _station As StationMaster = Nothing

        Using sql As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(sql) = False Then
                _resp.SetError(ErrorCode.DatabaseError, "Unable to Open DB Connection")
                GoTo Done
            End If
            _station = GetStationMaster(sql, AuthToken)
            If _station Is Nothing Then
                GoTo Done
            End If
            If _station.IsError Then
                _resp.SetError(_station.ErrCode, _station.ErrMsg)
                GoTo Done
            End If
            ' The transaction event is raised before the users are loaded, so it fires even if
            ' LoadUsers then fails.
            RaiseEvent ClientTransactionReceived(_station, "GalaxyTrackCoreService.GetUserList: User List Request completed")
            If LoadUsers(sql, _resp.UserList) = False Then
                _resp.SetError(ErrorCode.DatabaseError, "Unable to get User List - GalaxyTrackCoreService.GetUserList")
                GoTo Done
            End If
            _resp.ClearError()
        End Using

Done:
        Timer.Stop()
        AppLogger.LogMsg(LogLevel.Info, "GalaxyTrackCoreService.GetUserList: Station {0} Execution {1} ms", IPAddress, Timer.ElapsedMilliseconds.ToString())
        Return _resp
    End Function
    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Return UpdateStationStatus(AuthToken, Status)
    End Function
    ''' <summary>
    ''' Only validates the token and raises ClientStatusUpdate. Nothing about the status is written
    ''' to the database here.
    ''' </summary>
    Friend Shared Function UpdateStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse
        Dim Timer = Stopwatch.StartNew
        Dim IPAddress = GetClientAddress()

        Dim _resp As New CoreResponse(ErrorCode.UnknownError, "Unknown Failure Occured in the GalaxyTrackCoreService.SetStationStatus function")
        If String.IsNullOrWhiteSpace(AuthToken) Then
            _resp.SetError(ErrorCode.InvalidRequest, "Authorization Token is invalid")
            GoTo Done
        End If
        Dim _st As StationMaster
        Using _sqlDB As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(_sqlDB) = False Then
                _resp.SetError(ErrorCode.DatabaseError, "Unable to Open DB Connection")
                GoTo Done
            End If
            _st = GetStationMaster(_sqlDB, AuthToken)
            If _st Is Nothing Then GoTo Done
            If _st.IsError Then
                _resp.SetError(_st.ErrCode, _st.ErrMsg)
                GoTo Done
            End If
            _resp.ClearError()
            RaiseEvent ClientStatusUpdate(_st, Status)
        End Using
Done:
        Timer.Stop()
        ' CurrentTime is stamped on every return path, error responses included.
        _resp.CurrentTime = Date.Now
        Return _resp
    End Function

    ''' <summary>
    ''' Uses two connections. sql resolves the station and loads GalaxyTrack order rows, and sql2
    ''' reads order headers from Sage 500. The Sage query runs only after the station check
    ''' succeeds.
    ''' </summary>
    Public Function GetSalesOrdersToPick(AuthToken As String, OrderType As SageShipPriority, OrderStatus As SalesOrderStatus) As SalesOrderListResponse Implements ICoreService.GetSalesOrdersToPick
        Dim Timer = Stopwatch.StartNew
        Dim IPAddress = GetClientAddress()
        Dim _resp As New SalesOrderListResponse(ErrorCode.UnknownError, "GalaxyTrackCoreService.GetSalesOrdersToPick: Unknown Failure ")
        Dim _st As StationMaster = Nothing
        Dim _result As Boolean = False
        Using sql As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' On failure the error code and message are taken from the station object the helper
            ' set.
            If Not TryGetStationOnConnection(sql, AuthToken, _st) Then
                _resp.SetError(_st.ErrCode, _st.ErrMsg)
            Else
                RaiseEvent ClientTransactionReceived(_st, "GalaxyTrackCoreService.GetSalesOrdersToPick: Sales order Request started")
                _resp.ClearError()
            End If

            If Not _resp.IsError Then
                Using sql2 As New SqlClient.SqlConnection(GlobalFunctions.GetSage500ConnectionString())
                    Dim _sageOrds As New List(Of SageSalesOrder)

                    If OpenConnection(sql2) = False Then
                        _resp.SetError(ErrorCode.DatabaseError, "GalaxyTrackCoreService.GetSalesOrdersToPick: Unable to Open Sage DB Connection")
                    Else
                        ' SageShipPriority.All loads every order header. Any other value filters
                        ' the headers by that ship priority.
                        Select Case OrderType
                            Case SageShipPriority.All
                                _result = LoadAllSalesOrders(sql2, _sageOrds)
                            Case Else
                                _result = GetSalesOrderHeadersByShipPriority(sql2, OrderType, _sageOrds)
                        End Select
                        If Not _result Then
                            _resp.SetError(ErrorCode.DatabaseError, "GalaxyTrackCoreService.GetSalesOrdersToPick: Unable to get Sales order headers")
                        Else
                            _resp.ClearError()
                        End If
                    End If

                    If Not _resp.IsError Then
                        _resp.SalesOrders = New List(Of GalaxySalesOrder)
                        For Each _sageOrd In _sageOrds
                            Dim _galOrd As GalaxySalesOrder = Nothing
                            Dim _err As String = Nothing
                            ' A failed GalaxyTrack load marks the response as an error, but the
                            ' loop keeps going. Later orders can still be added, so the caller may
                            ' get a partial list together with an error.
                            If Not LoadSalesOrder(sql, _sageOrd.SOKey, _galOrd, _err) Then
                                _resp.SetError(ErrorCode.DatabaseError, _err)
                                Continue For
                            End If
                            ' A Sage order with no GalaxyTrack row is shown only under the Open or
                            ' All filters. For example, it is built from the Sage data alone for
                            ' Open and skipped for Ready.
                            If _galOrd Is Nothing Then
                                Select Case OrderStatus
                                    Case SalesOrderStatus.Open, SalesOrderStatus.All
                                        _galOrd = New GalaxySalesOrder(_sageOrd)
                                End Select
                            Else
                                ' An existing row is kept only when its own status matches the
                                ' filter. The empty true branches mean "keep".
                                Select Case OrderStatus
                                    Case SalesOrderStatus.Open
                                        If _galOrd.Status = SalesOrderStatus.Open Then
                                        Else
                                            _galOrd = Nothing
                                        End If
                                    Case SalesOrderStatus.OnHold
                                        ' OnHold also requires BackOrdered, so an on-hold order
                                        ' that is not back-ordered is dropped.
                                        If _galOrd.BackOrdered AndAlso _galOrd.Status = SalesOrderStatus.OnHold Then
                                        Else
                                            _galOrd = Nothing
                                        End If
                                    Case SalesOrderStatus.Ready
                                        If _galOrd.Status = SalesOrderStatus.Ready Then
                                        Else
                                            _galOrd = Nothing
                                        End If
                                    Case SalesOrderStatus.Void
                                        If _galOrd.Status = SalesOrderStatus.Void Then
                                        Else
                                            _galOrd = Nothing
                                        End If
                                    ' Orders in pick-list states are never returned, whatever
                                    ' their status.
                                    Case SalesOrderStatus.OpenPickList, SalesOrderStatus.OpenPartiallyPicked
                                        _galOrd = Nothing
                                    ' All keeps every existing row unchanged.
                                    Case SalesOrderStatus.All
                                    Case Else
                                        _galOrd = Nothing
                                End Select
                                ' Only rows that survive the filter are merged with their Sage
                                ' header.
                                If _galOrd IsNot Nothing Then
                                    _galOrd.MergeSageSalesOrder(_sageOrd)
                                End If
                            End If

                            If _galOrd IsNot Nothing Then
                                _resp.SalesOrders.Add(_galOrd)
                            End If
                        Next
                    End If
                End Using
            End If
        End Using
        Timer.Stop()
        ' The log captures the whole response text, so it records the final error state after any
        ' per-order failures.
        AppLogger.LogMsg(LogLevel.Info, "GalaxyTrackCoreService.GetSalesOrdersToPick: Station {0}: Response: {1} Execution {2} ms", IPAddress, _resp.ToString(), Timer.ElapsedMilliseconds.ToString())
        _resp.CurrentTime = Date.Now
        Return _resp
    End Function


End Class
