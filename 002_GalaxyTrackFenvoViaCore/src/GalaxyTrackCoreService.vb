' Authenticates client stations against the GalaxyTrack database and publishes their connection
' state to the rest of the service through shared events. AuthenticateStation hands off to
' AuthenticateAgainstDatabase. That method reads the station row by its key, checks the stored
' license against the key with CryptoLicensing, loads the logged-in user through LoadUserRecord
' when the IMS token is recent, and then writes a fresh auth token back. ReportStationDisconnect
' works the other way: it finds the station by auth token, clears its IMS token and raises
' ClientConnectionChanged with False. Each call opens and disposes its own SqlConnection, so no
' connection is shared between calls.
Imports System.Data.SqlClient
Imports LogicNP.CryptoLicensing
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports Resources.StringTable

Partial Public Class GalaxyTrackCoreService : Implements ICoreService

#Region "Class Variables"

    Private Const CompanySharePath As String = "\\fileserver.example\Company\"
    Private Const KDrivePathPattern As String = "^K:\\.*$"
    Friend Const CNST_L2V_KEY As String = "YOUR_LICENSE_VALIDATION_KEY"
    ''' <summary>
    ''' These events are Shared, so handlers subscribe on the class itself and receive notifications
    ''' raised by the shared methods below whichever service instance served the call.
    ''' </summary>
    Public Shared Event ClientStatusUpdate As ClientStatusUpdatedDelegate
    Public Shared Event ClientTransactionReceived As ClientTransactionReceivedDelegate
    Public Shared Event ClientConnectionChanged As ClientConnectionChangeDelegate
    Public Shared Event DBConnectionStateChange As ServiceStateChangedDelegate
    Public Shared Event PackSlipPrinted As EventHandler(Of EmailManager.PackSlipEventArgs)
    Public Shared Event EmailAlertAdded As EventHandler(Of EmailAlertEventArgs)
#End Region

#Region "Service Overrides"
    ''' <summary>
    ''' Shared statuses are built once for the class from localized strings, not once per service
    ''' instance.
    ''' </summary>
    Private Shared DefaultStatus As ServiceStatus = New ServiceStatus(LocalString(43796))
    Private Shared SecondaryStatus As ServiceStatus = New ServiceStatus(LocalString(43828))

#End Region

#Region "Methods Exposed to Clients"

    Public Function GetVersion() As String Implements ICoreService.GetVersion
        Return My.Application.Info.Version.ToString
    End Function

    Public Function AuthenticateStation(ByVal ActivationKey As String, ByRef UsrRecord As UserRecord) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        Return AuthenticateAgainstDatabase(ActivationKey, UsrRecord)
    End Function

    ''' <summary>
    ''' loggedInUser is only reassigned when the station's IMS token check passes; otherwise it
    ''' keeps whatever the caller passed in.
    ''' </summary>
    Friend Shared Function AuthenticateAgainstDatabase(ByVal stationKey As String, ByRef loggedInUser As UserRecord) As CoreAuthResponse
        Dim sw = System.Diagnostics.Stopwatch.StartNew
        Dim ip As String = GetClientAddress()

        ' The response starts as a failed authentication, so every path that never reaches
        ' ClearError returns a failure.
        Dim RetVal As New CoreAuthResponse(ErrorCode.FailedAuth, LocalString(1864))

        If String.IsNullOrWhiteSpace(stationKey) Then
            RetVal.SetError(ErrorCode.NoAuthKey, LocalString(43852))
        Else
            Dim Client As StationMaster
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                If OpenConnection(conn, "") Then
                    Client = ReadStation(conn, stationKey)
                    If Client.IsError Then
                        If Client.ErrCode = ErrorCode.InvalidLicense Then
                            'This is a red flag for hacking or BAD guessing. Log accordingly
                            RetVal.SetError(Client.ErrCode, Client.ErrMsg)
                            AppLogger.LogMsg(LogLevel.Warning, LocalString(43900), ip, stationKey)
                        Else
                            RetVal.SetError(Client.ErrCode, Client.ErrMsg)
                        End If
                    ElseIf String.IsNullOrEmpty(Client.LicenseKey) Then
                        RetVal.SetError(ErrorCode.InvalidLicense, LocalString(43986))
                    Else
                        'FIRST we test the key to make sure that they are providing a VALID key, not just spoofing the MACHINE KEY
                        Dim license As New CryptoLicense(Client.LicenseKey, LocalString(44030))
                        ' Three matches are accepted: the key equals the license's machine code,
                        ' the stored license equals a fixed localized value, or the key with a
                        ' localized suffix appended equals the machine code.
                        If stationKey = license.MachineCodeAsString _
                            Or Client.LicenseKey = LocalString(44402) _
                            Or stationKey & LocalString(44426) = license.MachineCodeAsString Then
                            AppLogger.LogMsg(LogLevel.Info, LocalString(44432), ip, stationKey, Client.LicenseKey)
                            Dim tokenAge = DateTime.Now.Subtract(Client.IMSAuthTimestamp)
                            AppLogger.LogMsg(LogLevel.Info, LocalString(44536), If(Client.IMSAuthToken Is Nothing, "(none)", "(set)"), Client.UserLoggedIn, tokenAge.Hours)
                            ' The user is loaded only when a token is set, the user id is positive
                            ' and the token is at most two hours old. A 90 minute token gives
                            ' TotalHours 1.5 and loads the user, while a 150 minute token gives
                            ' 2.5 and skips it. LoadUserRecord's result is ignored.
                            If Not Client.IMSAuthToken Is Nothing And Client.UserLoggedIn > 0 And tokenAge.TotalHours <= 2 Then LoadUserRecord(conn, Client.UserLoggedIn, loggedInUser)
                            RetVal.ClearError()
                            RetVal.AuthToken = Guid.NewGuid.ToString
                            RetVal.StationName = Client.Name
                            Client.AuthTimestamp = DateTime.Now
                            Client.IPAddress = ip
                            Client.AuthToken = RetVal.AuthToken
                            ' If writing the token fails, the response carries a DBError but
                            ' AuthToken and StationName stay filled in.
                            If Not UpdateAuthToken(conn, Client) Then RetVal.SetError(ErrorCode.DBError, LocalString(44702))
                        Else
                            AppLogger.LogMsg(LogLevel.Warning, LocalString(44758), ip, stationKey, Client.LicenseKey)
                            RetVal.SetError(ErrorCode.KeyMismatch, LocalString(44874))
                        End If
                    End If
                    ' The connected flag follows the station read alone, not RetVal, so a key
                    ' mismatch or license error still raises True when the row itself was read
                    ' without error.
                    RaiseEvent ClientConnectionChanged(Client, Client.IsError = False)
                Else
                    RetVal.SetError(ErrorCode.DBError, LocalString(22180))
                End If
            End Using
        End If
        ' Timing is logged on every path, including an empty key and a failed connection.
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, LocalString(44928), ip, stationKey, sw.ElapsedMilliseconds.ToString)
        Return RetVal

    End Function

    Private Overloads Shared Function LoadUserRecord(conn As SqlConnection, LoggedInId As Integer, ByRef VoLoggedin As UserRecord) As Boolean
        Dim RetVAl As Boolean = False
        ' The record is assigned before the Try, so the caller gets a non-Nothing UserRecord even
        ' when the query throws or returns no rows.
        VoLoggedin = New UserRecord
        Try
            Using sCmd As SqlCommand = conn.CreateCommand
                sCmd.CommandText = LocalString(45004)
                sCmd.Parameters.AddWithValue(LocalString(45208), LoggedInId)
                Using reader As SqlDataReader = sCmd.ExecuteReader
                    ' Each row replaces the previous one, so with several matches the last row
                    ' read wins.
                    While reader.Read
                        Dim vo2load As New UserRecord
                        vo2load.UserID = SqlConnectionManager.GetIntegerValue(reader(LocalString(45226)), 0)
                        vo2load.UserName = SqlConnectionManager.GetStringValue(reader(LocalString(27570)), Nothing, True)
                        vo2load.UserPin = SqlConnectionManager.GetStringValue(reader(LocalString(45242)), Nothing, True)
                        vo2load.Active = SqlConnectionManager.GetBooleanValue(reader(LocalString(45260)), False)
                        vo2load.AdminLevel = SqlConnectionManager.GetIntegerValue(reader(LocalString(45276)), 0)
                        VoLoggedin = vo2load
                    End While
                    ' The result is True even when no rows matched, leaving the empty record from
                    ' above.
                    RetVAl = True
                End Using
            End Using
        Catch ex As Exception
            RetVAl = False
            AppLogger.LogMsg(LogLevel.Warning, LocalString(45300), ex.Message)
        End Try
        Return RetVAl
    End Function

    Friend Shared Sub ReportStationDisconnect(authToken As String)
        Dim ip As String = GetClientAddress()
        Dim TheClient As StationMaster = Nothing
        Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            If OpenConnection(conn, "") Then
                TheClient = GetStationMaster(conn, authToken)
                ' Returning inside the Using still disposes the connection, and no disconnect
                ' event is raised for a missing or errored station.
                If TheClient Is Nothing Then Return
                If TheClient.IsError Then Return
                ' A failed clear is only logged, and the disconnect event is still raised
                ' afterwards.
                If Not ClearImsAuthToken(conn, TheClient) Then AppLogger.LogMsg(LogLevel.Error, LocalString(45412), TheClient.ToString)
                RaiseEvent ClientConnectionChanged(TheClient, False)
            End If
        End Using
    End Sub

#End Region

End Class
