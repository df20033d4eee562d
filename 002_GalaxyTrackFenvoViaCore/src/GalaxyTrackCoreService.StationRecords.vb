' Reads and writes station records and related log rows through a SqlConnection passed in by the
' caller. Each method builds one SqlCommand from a shared SQL constant and binds its parameters.
' The insert and update methods report success only when exactly one row is affected, and the
' lookup returns a StationMaster holding either row data or an error code. Several operations use
' both a plain statement and a CDS form of it. The lookup and the logged-in update fall back to
' the CDS form when the first attempt finds nothing, while the token-clearing methods pick the CDS
' form when both tokens are set. Exceptions are logged and turned into a failure result instead of
' being rethrown, except those thrown by EmailAlertAdded handlers.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService


    ''' <summary>
    ''' Looks up a station whose name matches the given token, first with the plain query and then
    ''' with the CDS query. The first row found is mapped into a StationMaster, field by field,
    ''' through the SqlConnectionManager getters.
    ''' </summary>
    Private Shared Function GetStationMaster(conn As SqlConnection, authToken As String) As StationMaster
        ' This error result is returned only when an exception is thrown before any row is read. A
        ' token that matches no station yields NotActivated instead.
        Dim station As New StationMaster(ErrorCode.StationNotFound, "No station found with the Name given")
        ' Records that the plain query found no row, so the CDS query runs only in that case.
        Dim newStation As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandText = SQL_SEL_STATION_MASTER
                cmd.Parameters.AddWithValue("@name", authToken)
                Using rdr As SqlDataReader = cmd.ExecuteReader
                    ' Only the first matching row is used. Any further rows with the same token are
                    ' ignored.
                    If rdr.Read Then
                        ' An error code and message are set only through the two-argument
                        ' constructor, so a found row yields an instance built without them.
                        station = New StationMaster()
                        station.Name = SqlConnectionManager.GetStringValue(rdr(String_name), Nothing, False)
                        station.Description = SqlConnectionManager.GetStringValue(rdr(String_description), Nothing, False)
                        station.CreationDate = SqlConnectionManager.GetDateValue(rdr(String_creationDate), DateTime.MinValue)
                        station.ActivationKey = SqlConnectionManager.GetStringValue(rdr(String_activationKey), Nothing, False)
                        station.IPAddress = SqlConnectionManager.GetStringValue(rdr(String_ipAddress), Nothing, False)
                        station.AuthToken = SqlConnectionManager.GetStringValue(rdr(String_authToken), Nothing, False)
                        station.AuthTimestamp = SqlConnectionManager.GetDateValue(rdr(String_authTimestamp), DateTime.MinValue)
                        station.IMSAuthToken = SqlConnectionManager.GetStringValue(rdr(String_imsAuthToken), Nothing, False)
                        station.IMSAuthTimestamp = SqlConnectionManager.GetDateValue(rdr(String_imsAuthTimestamp), DateTime.MinValue)
                        station.LicenseKey = SqlConnectionManager.GetStringValue(rdr(String_licenseKey), Nothing, False)
                        station.UserLoggedIn = SqlConnectionManager.GetIntegerValue(rdr(String_userLoggedIn), -1)
                        station.UserName = SqlConnectionManager.GetStringValue(rdr(String_userName), Nothing, True)
                    Else
                        newStation = True
                        station = New StationMaster(ErrorCode.NotActivated, "No station found in table with the name given")
                    End If
                End Using
                ' The first reader is disposed by its Using block before this point. A
                ' SqlConnection allows only one open reader unless multiple active result sets are
                ' enabled, so the CDS query could not run inside that block. The command keeps its
                ' @name parameter, so the CDS query matches the same token.
                If (newStation = True) Then
                    ' look for "CDS" name
                    cmd.CommandText = SQL_SEL_CDS_STATION_MASTER
                    Using rdr As SqlDataReader = cmd.ExecuteReader
                        If rdr.Read Then
                            station = New StationMaster()
                            station.Name = SqlConnectionManager.GetStringValue(rdr(String_name), Nothing, False)
                            station.Description = SqlConnectionManager.GetStringValue(rdr(String_description), Nothing, False)
                            station.CreationDate = SqlConnectionManager.GetDateValue(rdr(String_creationDate), DateTime.MinValue)
                            station.ActivationKey = SqlConnectionManager.GetStringValue(rdr(String_activationKey), Nothing, False)
                            station.IPAddress = SqlConnectionManager.GetStringValue(rdr(String_ipAddress), Nothing, False)
                            station.AuthToken = SqlConnectionManager.GetStringValue(rdr(String_authToken), Nothing, False)
                            station.AuthTimestamp = SqlConnectionManager.GetDateValue(rdr(String_authTimestamp), DateTime.MinValue)
                            station.IMSAuthToken = SqlConnectionManager.GetStringValue(rdr(String_imsAuthToken), Nothing, False)
                            station.IMSAuthTimestamp = SqlConnectionManager.GetDateValue(rdr(String_imsAuthTimestamp), DateTime.MinValue)
                            station.LicenseKey = SqlConnectionManager.GetStringValue(rdr(String_licenseKey), Nothing, False)
                            station.UserLoggedIn = SqlConnectionManager.GetIntegerValue(rdr(String_userLoggedIn), -1)
                            station.UserName = SqlConnectionManager.GetStringValue(rdr(String_userName), Nothing, True)
                        Else
                            ' When neither query returns a row, the result is NotActivated, not
                            ' StationNotFound.
                            station = New StationMaster(ErrorCode.NotActivated, "No station found in table with the name given")
                        End If
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' The method still returns station, which keeps whatever state it had when the
            ' exception was thrown. That is the StationNotFound default, NotActivated, or a partly
            ' filled record if a column read failed during mapping.
            AppLogger.LogMsg(LogLevel.Error, "Unable to load station setting: {0}", ex)
        End Try
        Return station
    End Function

    ''' <summary>
    ''' Writes a logged-in value for the station whose name matches the token and returns a boxed
    ''' Boolean. A status of zero or below is stored as database null, so a status of 0 clears the
    ''' value while 5 stores 5.
    ''' </summary>
    Private Shared Function SetUserLoggedInStatus(conn As SqlConnection, authToken As String, status As Integer) As Object
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandText = SQL_UPD_USER_LOGGED_IN_STATUS
                If (status <= 0) Then
                    cmd.Parameters.AddWithValue("@UserLoggedIn", DBNull.Value)
                Else
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UserLoggedIn", status))
                End If
                ' The token is bound as @name with a size of 50 and no null allowed, and is
                ' matched against the station name as in GetStationMaster.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@name", authToken, 50, False))
                success = (cmd.ExecuteNonQuery = 1)

                ' Success needs exactly one row. When the token matches zero rows or several rows,
                ' the CDS update is tried with the same parameters.
                If (success = False) Then
                    cmd.CommandText = SQL_UPD_CDS_USER_LOGGED_IN_STATUS
                    success = (cmd.ExecuteNonQuery = 1)
                End If
            End Using
        Catch ex As Exception
            success = False
            ' Only the exception message is logged, not the stack trace, and a failure in either
            ' update returns False.
            AppLogger.LogMsg(LogLevel.Error, "Unable to set user loggedin status for station {0} to {1}.  Error = {2}", authToken, status.ToString(), ex.Message)
        End Try
        Return success
    End Function


#Region "EmailManager"

    ''' <summary>
    ''' Inserts one pack-slip log row and returns a boxed Boolean that is True only when exactly one
    ''' row was inserted. The print job and hierarchy columns are always written as null.
    ''' </summary>
    Private Shared Function InsertPackSlipLog(conn As SqlConnection, log As EmailManager.PackSlipLog) As Object
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandText = SQL_INSERT_PACKSLIP_LOG
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@printTime", log.PrintTime, False))                  ' Don't allow nulls
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@custID", log.CustID, 50, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@salesOrder", log.SalesOrder, 50, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@fileName", log.FileName, 50, False))
                ' The pattern is case-sensitive, so only a lowercase drive prefix matches:
                ' "c:\slips\a.pdf" becomes "c\slips\a.pdf", while "C:\slips\a.pdf" is stored
                ' unchanged. Replace removes every colon in the path, and it rewrites log itself,
                ' so the caller's object keeps the changed path. A null path makes Regex.IsMatch
                ' throw, which is caught below and gives False.
                If (Regex.IsMatch(log.FullPathFileName, "^[a-z]+:[\\]")) Then
                    log.FullPathFileName = log.FullPathFileName.Replace(":", "")
                End If
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@fullPathFileName", log.FullPathFileName, 250, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@localCopy", log.LocalCopy))
                cmd.Parameters.AddWithValue("@printJobID", DBNull.Value)        ' nullable
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@errorCode", log.ErrorCode))
                cmd.Parameters.AddWithValue("@hierarchyID", DBNull.Value)
                success = (cmd.ExecuteNonQuery = 1)
            End Using
        Catch ex As Exception
            success = False
            ' The log object and the whole exception are formatted into one string before it
            ' reaches the logger.
            AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to insert PackSlipLog record: {0}. Error = {1}", log, ex))
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Inserts one email-alert row and returns a boxed Boolean. EmailAlertAdded is raised with the
    ''' same observation only after the insert affected exactly one row.
    ''' </summary>
    Friend Shared Function LogEmailAlert(conn As SqlConnection, log As EmailAlertObservation) As Object
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandText = SQL_INSERT_EMAIL_ALERT
                ' Observer properties
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@alertTime", log.AlertTime, False))   ' Don't allow nulls
                ' The alert type is sent as its integer value.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@alertType", CInt(log.AlertType)))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@emailSubject", log.EmailSubject, 250, False))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@emailBody", log.EmailBody, 1000, False))
                ' The null-or-whitespace check runs first, so a missing attachment skips the
                ' regex, which would throw on Nothing. As with pack slips, only a lowercase drive
                ' prefix matches, and every colon is removed from log.EmailAttachment itself.
                If (String.IsNullOrWhiteSpace(log.EmailAttachment) = False AndAlso Regex.IsMatch(log.EmailAttachment, "^[a-z]+:[\\]")) Then
                    log.EmailAttachment = log.EmailAttachment.Replace(":", "")
                End If
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@emailAttachment", log.EmailAttachment, 250, True))
                cmd.Parameters.AddWithValue("@alertResponse", DBNull.Value)        ' nullable
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@errorCode", log.ErrorCode))
                cmd.Parameters.AddWithValue("@hierarchyID", DBNull.Value)
                success = (cmd.ExecuteNonQuery = 1)
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, String.Format("Unable to insert EmailAlert record: {0}. Error = {1}", log, ex))
        End Try
        ' The event is raised outside the Try block, so an exception thrown by a handler is not
        ' caught here and reaches the caller. The sender is Nothing because the method is Shared.
        If (success = True) Then
            ' Raise the event to notify anyone interested that there's been a new email alert
            RaiseEvent EmailAlertAdded(Nothing, New EmailAlertEventArgs(log))
        End If
        Return success
    End Function

#End Region

    ''' <summary>
    ''' Clears the token of the station passed ByRef and stamps AuthTimestamp with the current local
    ''' time. That timestamp is then written to the row with the station's name, and the method
    ''' returns True only when exactly one row changes.
    ''' </summary>
    Private Shared Function ClearAuthToken(conn As SqlConnection, ByRef station As StationMaster) As Boolean
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                'Disconnect any others logging on with same name 
                If ((station.AuthToken IsNot Nothing) And (station.IMSAuthToken IsNot Nothing)) Then
                    cmd.CommandText = SQL_UPD_CDS_AUTH_TOKEN
                Else
                    cmd.CommandText = SQL_UPD_AUTH_TOKEN
                End If
                'reset the station authToken and authTimestamp
                station.AuthToken = Nothing
                station.AuthTimestamp = DateTime.Now
                cmd.Parameters.AddWithValue("@authTimestamp", station.AuthTimestamp)
                cmd.Parameters.AddWithValue("@name", station.Name)
                success = (cmd.ExecuteNonQuery = 1)           ' Should return 1 if successful
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "Error in ResetAuthToken : station={0}, Error={1}", station.ToString(), ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Does for the IMS token what ClearAuthToken does for the auth token. It picks the statement
    ''' by the same two-token test and clears IMSAuthToken and stamps IMSAuthTimestamp before the
    ''' update runs. It returns True only for exactly one affected row.
    ''' </summary>
    Private Shared Function ClearImsAuthToken(conn As SqlConnection, ByRef station As StationMaster) As Boolean
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                'Disconnect any others logging on with same name 
                If ((station.AuthToken IsNot Nothing) And (station.IMSAuthToken IsNot Nothing)) Then
                    cmd.CommandText = SQL_UPD_CDS_IMS_AUTH_TOKEN
                Else
                    cmd.CommandText = SQL_UPD_IMS_AUTH_TOKEN
                End If
                'reset the station authToken and authTimestamp
                station.IMSAuthToken = Nothing
                station.IMSAuthTimestamp = DateTime.Now
                ' The IMS timestamp is bound under the @authTimestamp name, the same parameter
                ' name ClearAuthToken uses.
                cmd.Parameters.AddWithValue("@authTimestamp", station.IMSAuthTimestamp)
                cmd.Parameters.AddWithValue("@name", station.Name)
                success = (cmd.ExecuteNonQuery = 1)           ' Should return 1 if successful
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "Error in ResetIMSAuthToken : station={0}, Error={1}", station.ToString(), ex.Message)
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Writes the station's IP address, auth token and auth timestamp to the row with the station's
    ''' name. It returns True only when exactly one row changes, and it leaves the station object
    ''' unchanged.
    ''' </summary>
    Private Shared Function UpdateAuthToken(conn As SqlConnection, station As StationMaster) As Boolean
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                'update Machine
                cmd.CommandText = SQL_UPD_DCO_LOGIN
                cmd.Parameters.AddWithValue("@ipAddress", station.IPAddress)
                cmd.Parameters.AddWithValue("@authToken", station.AuthToken)
                cmd.Parameters.AddWithValue("@authTimestamp", station.AuthTimestamp)
                cmd.Parameters.AddWithValue("@name", station.Name)
                success = (cmd.ExecuteNonQuery = 1)           ' Should return 1 if successful
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "Error in UpdateClientMachine: {0}", ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' The token and timestamp bound here come from AuthToken and AuthTimestamp, the same fields
    ''' UpdateAuthToken sends. Only the statement text differs from that method.
    ''' </summary>
    Private Shared Function UpdateImsAuthToken(conn As SqlConnection, station As StationMaster) As Boolean
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                'update Machine ims data
                cmd.CommandText = SQL_UPD_IMS_LOGIN
                cmd.Parameters.AddWithValue("@ipAddress", station.IPAddress)
                cmd.Parameters.AddWithValue("@authToken", station.AuthToken)
                cmd.Parameters.AddWithValue("@authTimestamp", station.AuthTimestamp)
                cmd.Parameters.AddWithValue("@name", station.Name)
                success = (cmd.ExecuteNonQuery = 1)           ' Should return 1 if successful
            End Using
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, "Error in UpdateClientIMSMachine: {0}", ex.Message)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Inserts one user-activity row and returns True only when exactly one row is inserted. The
    ''' activity type is sent in its code form from ActTypeAsCode, and the text sizes passed are 50,
    ''' 30, 10, 12 and 100.
    ''' </summary>
    Private Shared Function InsertUserActivity(conn As SqlConnection, item As UserActivity) As Boolean
        Dim success As Boolean = False
        Try
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandText = SQL_INSERT_USER_ACTIVITY
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@activityTime", item.ActivityTime, False))  ' don't allow nulls
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@actType", item.ActTypeAsCode, 50, False))  ' don't allow nulls
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@userId", item.UserId))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@stationName", item.StationName, 30, False))  ' don't allow nulls
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@salesOrder", item.SalesOrder, 10, True))  ' nullable
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@custID", item.CustID, 12, True))  ' nullable
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@data", item.Data, 100, True))  ' nullable
                success = (cmd.ExecuteNonQuery = 1)           ' Should return 1 if successful
            End Using
        Catch ex As Exception
            success = False
            ' Failures are logged at warning level, unlike the other inserts here, which log
            ' errors.
            AppLogger.LogMsg(LogLevel.Warning, "Unable to insert UserActivity record: {0}, Error={1}", item.ToString(), ex.Message)
        End Try
        Return success
    End Function

End Class
