' Reads customer records and hold flags from an AR_Customer table, checks and takes order locks
' through stored procedures, and reads, inserts, updates and deletes rows in a STATION table, plus
' a user list. The customer and hold helpers work on a connection the caller has already opened.
' The lock, station and user methods each open and dispose their own connection through
' OpenConnection. Lock methods use the connection string from GetSage500ConnectionString; station,
' maintenance and user methods use the GalaxyTrack one. Most failures are logged through AppLogger
' and come back as False or as an error code on a response object rather than as exceptions.
Imports RenleTro
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports Westwind.Utilities
Imports System.ServiceModel
Imports System.Net.Mail
Imports System.ServiceModel.Description

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService


#Region "XACCT Customers"

    ''' <summary>
    ''' Looks up one customer by CustID on the caller's open connection and reads only the first row
    ''' returned. True means the query ran, not that a customer exists: an unknown ID gives True
    ''' with custRecord still Nothing, so callers must test both. If the CustID column gives no
    ''' usable value, the requested custId is used in its place.
    ''' </summary>
    Private Shared Function TryGetCustomer(ByVal dbConn As SqlClient.SqlConnection, ByVal custId As String, ByRef custRecord As SageCustomer) As Boolean
        Dim rtn As Boolean = False
        custRecord = Nothing
        Try
            Using dbCmd As SqlClient.SqlCommand = dbConn.CreateCommand()
                dbCmd.CommandText = "SELECT * FROM AR_Customer WHERE [CustID] = @custId"
                dbCmd.Parameters.AddWithValue("@custId", custId)
                Using dbRdr As SqlClient.SqlDataReader = dbCmd.ExecuteReader()
                    If dbRdr.Read() Then
                        custRecord = New SageCustomer()
                        With custRecord
                            .CustID = SqlConnectionManager.GetStringValue(dbRdr("CustID"), custId, True)
                            .CustName = SqlConnectionManager.GetStringValue(dbRdr("CustName"), Nothing, True)
                            ' The contact address comes from the U_QUOTE_EMAIL column.
                            ' LoadCustomers does not read this column.
                            .ContactEmailAddr = SqlConnectionManager.GetStringValue(dbRdr("U_QUOTE_EMAIL"), Nothing, True)
                        End With
                    End If
                End Using ' dbRdr
            End Using ' dbCmd
            rtn = True
        Catch ex As Exception
            rtn = False
            AppLogger.LogMsg(LogLevel.Error, "[GetSageCustomerInfo][SQL] Failed to retrieve record KERN AR_Customers", {ex})
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Reads every AR_Customer row and keeps only ID and name. custList is replaced by a new list
    ''' before the query runs. If an exception occurs partway through, the caller gets False
    ''' together with the rows read up to that point.
    ''' </summary>
    Private Shared Function LoadCustomers(ByVal dbConn As SqlClient.SqlConnection, ByRef custList As List(Of SageCustomer)) As Boolean
        Dim rtn As Boolean = False
        custList = New List(Of SageCustomer)
        Try
            Using dbCmd As SqlClient.SqlCommand = dbConn.CreateCommand()
                dbCmd.CommandText = "SELECT * FROM AR_Customer"
                Using dbRdr As SqlClient.SqlDataReader = dbCmd.ExecuteReader()
                    While dbRdr.Read()
                        Dim custRecord As New SageCustomer()
                        custRecord.CustID = SqlConnectionManager.GetStringValue(dbRdr("CustID"), Nothing, True)
                        custRecord.CustName = SqlConnectionManager.GetStringValue(dbRdr("CustName"), Nothing, True)
                        custList.Add(custRecord)
                    End While
                End Using ' dbRdr
            End Using ' dbCmd
            rtn = True
        Catch ex As Exception
            rtn = False
            AppLogger.LogMsg(LogLevel.Error, "[GetSageCustomers][SQL] Failed to retrieve records KERN AR_Customers", {ex})
        End Try
        Return rtn
    End Function

#End Region

#Region "XACCT Control Functions"
    ''' <summary>
    ''' Matches on the integer u_CUSTID column, not on CustID. The flags are tested in order AP, AR
    ''' pay, invoices, and each flag equal to 1 overwrites HoldReason. For example, APOnHold=1 and
    ''' INVOnHold=1 gives "Ar Invoices On Hold". OnHold is only ever set to True here, so the caller
    ''' must pass a response object whose OnHold starts as False. If several rows match, later rows
    ''' overwrite earlier reasons.
    ''' </summary>
    Private Shared Function GetHoldStatus(ByVal dbConn As SqlClient.SqlConnection, ByVal custId As Integer, ByRef response As HoldStatusResponse) As Boolean
        Dim rtn As Boolean = False
        Try
            Using dbCmd As SqlClient.SqlCommand = dbConn.CreateCommand()
                dbCmd.CommandText = "SELECT [u_XACCT_APOnHold], [u_XACCT_ARPayHold], [u_XACCT_INVOnHold] FROM [Kern].dbo.AR_Customer WHERE [u_CUSTID] = @UniqueId"
                dbCmd.Parameters.AddWithValue("@UniqueId", custId)
                Using dbRdr As SqlClient.SqlDataReader = dbCmd.ExecuteReader()
                    While dbRdr.Read()
                        ' A null flag reads as 0, so a missing value never counts as a hold.
                        If SqlConnectionManager.GetIntegerValue(dbRdr("u_XACCT_APOnHold"), 0) = 1 Then
                            response.HoldReason = "ArAP Hold"
                            response.OnHold = True
                        End If
                        If SqlConnectionManager.GetIntegerValue(dbRdr("u_XACCT_ARPayHold"), 0) = 1 Then
                            response.HoldReason = "Ar Payables And Receivables On Hold"
                            response.OnHold = True
                        End If
                        If SqlConnectionManager.GetIntegerValue(dbRdr("u_XACCT_INVOnHold"), 0) = 1 Then
                            response.HoldReason = "Ar Invoices On Hold"
                            response.OnHold = True
                        End If
                    End While
                    ' ClearError runs only after all rows are read. A failure partway through
                    ' leaves the error code and message set by the catch block instead.
                    response.ClearError()
                End Using ' dbRdr
            End Using ' dbCmd
            rtn = True
        Catch ex As Exception
            ' On failure the exception message goes into ErrMsg, and the hold fields keep whatever
            ' had been set before the error.
            response.ErrCode = ErrorCode.ProgramLogicError
            response.ErrMsg = ex.Message
            rtn = False
            AppLogger.LogMsg(LogLevel.Error, String.Format("[GetHoldStatus][SQL] Failed {0}", ex))
        End Try
        Return rtn
    End Function
    Private Function CheckOrderLock(ByRef lockexp As Integer) As Boolean
        Dim outVal As Boolean = False
        lockexp = -1
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                Using dbcmd As SqlClient.SqlCommand = dbConn.CreateCommand
                    Try
                        dbcmd.CommandType = CommandType.StoredProcedure
                        dbcmd.CommandText = "dbo.GT_CheckOrderLock"
                        ' Both lock methods pass the same fixed session name "GalaxyTrack", so
                        ' every caller of this service uses one lock session.
                        dbcmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionId", "GalaxyTrack", 30, False))
                        dbcmd.Parameters.Add("@Return", SqlDbType.Int)
                        dbcmd.Parameters("@Return").Direction = ParameterDirection.Output
                        outVal = (dbcmd.ExecuteScalar() = 0)
                        ' Output parameters are read after ExecuteScalar has finished and closed
                        ' its result, which is when SqlClient fills them.
                        lockexp = SqlConnectionManager.GetIntegerValue(dbcmd.Parameters("@Return").Value, -1)
                    Catch ex As Exception
                        outVal = False
                        AppLogger.LogMsg(LogLevel.Critical, "[CheckForOrderLock][SQL] Failure [{0}]", {ex.Message})
                    End Try
                End Using
            Else
                outVal = False
                AppLogger.LogMsg(LogLevel.Error, "[CheckForOrderLock][SQL] Failed to establish connection to DB.")
            End If
        End Using
        Return outVal
    End Function
    Private Function ObtainOrderLock(ByVal orderId As Integer, ByRef lockError As Integer) As Boolean
        Dim outval As Boolean = False
        ' lockError stays 0 when the connection fails or the call throws before the output is
        ' read. A null output becomes -1 instead.
        lockError = 0
        Using dbconn As New SqlClient.SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbconn, connErr) Then
                Using dbcmd As SqlClient.SqlCommand = dbconn.CreateCommand()
                    Try
                        dbcmd.CommandType = CommandType.StoredProcedure
                        dbcmd.CommandText = "dbo.GT_ObtainOrderLock"
                        dbcmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@OrderId", orderId))
                        dbcmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SessionId", "GalaxyTrack", 30, False))
                        dbcmd.Parameters.Add("@Return", SqlDbType.Int)
                        dbcmd.Parameters("@Return").Direction = ParameterDirection.Output
                        ' The scalar result is discarded; only the output parameter is examined.
                        dbcmd.ExecuteScalar()
                        lockError = SqlConnectionManager.GetIntegerValue(dbcmd.Parameters("@Return").Value, -1)
                        outval = ((lockError = 1) OrElse (lockError = 2))
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.Critical, "[ObtainOrderLock][SQL] KOID[{0}] Failure [{1}]", {orderId, ex.Message})
                        outval = False
                    End Try
                End Using
            Else
                outval = False
                AppLogger.LogMsg(LogLevel.Error, "[ObtainOrderLock][SQL] Failed to establish connection to DB.")
            End If
        End Using
        Return outval
    End Function
#End Region

#Region "NA - Stations"
    ''' <summary>
    ''' Opens the station database and passes the station to ClearAuthToken, returning its
    ''' result. A connection that will not open gives False without a log entry.
    ''' </summary>
    Friend Shared Function ClearStationAuthToken(ByVal s As StationMaster) As Boolean
        Dim sOut As Boolean = False
        Try
            Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim connErr As String = ""
                If OpenConnection(dbConn, connErr) Then
                    sOut = ClearAuthToken(dbConn, s)
                End If ' dbConn
            End Using
        Catch ex As Exception
            sOut = False
            AppLogger.LogMsg(LogLevel.Error, "[AddStation][SQL] Failure: ", {ex})
        End Try
        Return sOut
    End Function

    ''' <summary>
    ''' Has the same shape as ClearStationAuthToken but passes the station to ClearImsAuthToken. A
    ''' connection that will not open gives False with no log entry, while exceptions are logged.
    ''' </summary>
    Friend Shared Function ClearStationImsAuthToken(ByVal s As StationMaster) As Boolean
        Dim sOut As Boolean = False
        Try
            Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim connErr As String = ""
                If OpenConnection(dbConn, connErr) Then
                    sOut = ClearImsAuthToken(dbConn, s)
                End If
            End Using
        Catch ex As Exception
            sOut = False
            AppLogger.LogMsg(LogLevel.Error, "[UpdateStation][SQL] Failure: ", {ex})
        End Try
        Return sOut
    End Function

    ''' <summary>
    ''' Runs GT_InitNewDatabase on the GalaxyTrack database. The command keeps the default Text
    ''' type, so the procedure name is sent as a one-statement batch. The method returns True only
    ''' when that runs without error, and returns False silently when the connection fails.
    ''' </summary>
    Friend Shared Function RunMaintenanceScript() As Boolean
        Dim outvalue As Boolean = False
        Try
            Using dbconn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim connErr As String = ""
                If OpenConnection(dbconn, connErr) Then
                    Using dbcmd As New SqlClient.SqlCommand("dbo.GT_InitNewDatabase", dbconn)
                        dbcmd.ExecuteNonQuery()
                        outvalue = True
                    End Using
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "[InitNewDatabase][SQL] Failed: {0}", {ex})
            outvalue = False
        End Try
        Return outvalue
    End Function

    ''' <summary>
    ''' Reads every STATION row into StationMaster objects. The DNSName column is stored in
    ''' IPAddress. If the connection will not open, the method returns False with an empty list and
    ''' no log entry.
    ''' </summary>
    Friend Shared Function GetAllStations(ByRef stationList As List(Of StationMaster)) As Boolean
        Dim sOut As Boolean = False
        stationList = New List(Of StationMaster)
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                ' Build a station list
                Try
                    Using dbcmd As New SqlClient.SqlCommand("SELECT * FROM STATION", dbConn)
                        Using dbrdr As SqlClient.SqlDataReader = dbcmd.ExecuteReader
                            While dbrdr.Read
                                Dim curStation As New StationMaster
                                curStation.Name = SqlConnectionManager.GetStringValue(dbrdr("StationName"), Nothing, False)
                                curStation.Description = SqlConnectionManager.GetStringValue(dbrdr("Description"), Nothing, False)
                                ' Null dates become DateTime.MinValue, so callers can detect a
                                ' missing DateAdded or AuthTimeStamp by comparing against it.
                                curStation.CreationDate = SqlConnectionManager.GetDateValue(dbrdr("DateAdded"), DateTime.MinValue)
                                curStation.ActivationKey = SqlConnectionManager.GetStringValue(dbrdr("ActivationKey"), Nothing, False)
                                curStation.IPAddress = SqlConnectionManager.GetStringValue(dbrdr("DNSName"), Nothing, False)
                                curStation.AuthToken = SqlConnectionManager.GetStringValue(dbrdr("AuthToken"), Nothing, True)
                                curStation.AuthTimestamp = SqlConnectionManager.GetDateValue(dbrdr("AuthTimeStamp"), DateTime.MinValue)
                                curStation.LicenseKey = SqlConnectionManager.GetStringValue(dbrdr("LicenseKey"), Nothing, False)
                                stationList.Add(curStation)
                            End While
                            ' True is set only after the last row is read. An exception partway
                            ' through returns False, and the list keeps the stations already
                            ' added.
                            sOut = True
                        End Using ' dbrdr
                    End Using ' dbcmd
                Catch ex As Exception
                    sOut = False
                    AppLogger.LogMsg(LogLevel.Error, "[ImportAllStation][SQL] Failure: {0}", {ex.Message})
                End Try
            End If ' dbConn
        End Using
        Return sOut
    End Function

    ''' <summary>
    ''' StationName identifies the row and is never changed. DateAdded, AuthToken and AuthTimeStamp
    ''' are left as they are. The result is True only when exactly one row changed, so an unknown
    ''' name returns False without a log entry.
    ''' </summary>
    Friend Shared Function UpdateStation(ByVal s As StationMaster) As Boolean
        Dim sOut As Boolean = False
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                Try
                    Using dbCmd As SqlClient.SqlCommand = dbConn.CreateCommand()
                        dbCmd.CommandText = "UPDATE STATION SET Description = @desc, ActivationKey = @aKey, DNSName = @dns, LicenseKey = @lKey WHERE StationName = @name"
                        dbCmd.Parameters.AddWithValue("@desc", s.Description)
                        dbCmd.Parameters.AddWithValue("@aKey", s.ActivationKey)
                        dbCmd.Parameters.AddWithValue("@dns", s.IPAddress)
                        dbCmd.Parameters.AddWithValue("@lKey", s.LicenseKey)
                        dbCmd.Parameters.AddWithValue("@name", s.Name)
                        sOut = (dbCmd.ExecuteNonQuery() = 1)
                    End Using
                Catch ex As Exception
                    sOut = False
                    AppLogger.LogMsg(LogLevel.Error, "[SQL] Failed to update station record: {0}", {ex.Message})
                End Try
            End If
        End Using
        Return sOut
    End Function

    ''' <summary>
    ''' Inserts a new STATION row. DateAdded is taken from this server's local clock at insert time,
    ''' and the station's own CreationDate is ignored. AuthToken and AuthTimeStamp are not supplied.
    ''' </summary>
    Friend Shared Function InsertStation(ByVal s As StationMaster) As Boolean
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                Try
                    Using dbCmd As New SqlClient.SqlCommand("INSERT INTO dbo.STATION([StationName], [Description], [DateAdded], [ActivationKey], [DNSName], [LicenseKey]) VALUES (@name, @desc, @dateAdded, @aKey, @dns, @lKey)", dbConn)
                        dbCmd.Parameters.AddWithValue("@name", s.Name)
                        dbCmd.Parameters.AddWithValue("@desc", s.Description)
                        dbCmd.Parameters.AddWithValue("@dateAdded", DateTime.Now())
                        dbCmd.Parameters.AddWithValue("@aKey", s.ActivationKey)
                        dbCmd.Parameters.AddWithValue("@dns", s.IPAddress)
                        dbCmd.Parameters.AddWithValue("@lKey", s.LicenseKey)
                        ' Returning inside the Using blocks still disposes the command and the
                        ' connection. A connection that will not open, or an insert that throws,
                        ' ends at the final Return False.
                        Return (dbCmd.ExecuteNonQuery() = 1)
                    End Using
                Catch e As Exception
                    AppLogger.LogMsg(LogLevel.Error, "[SQL] Failed to add station record: {0}", {e.Message})
                End Try
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes by name and returns True only when exactly one row was removed. A name that matches
    ''' nothing returns False without a log entry.
    ''' </summary>
    Friend Shared Function DeleteStation(stationName As String) As Boolean
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                Try
                    Using dbCmd As New SqlClient.SqlCommand("DELETE FROM dbo.STATION WHERE StationName=@name", dbConn)
                        dbCmd.Parameters.Add(New SqlClient.SqlParameter("@name", stationName))
                        Return (dbCmd.ExecuteNonQuery() = 1)
                    End Using
                Catch e As Exception
                    AppLogger.LogMsg(LogLevel.Error, "[SQL] Failed to station name record: {0}", {e.Message})
                End Try
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' The response starts as ErrorCode.Unknown and is changed only by ClearError or SetError,
    ''' depending on whether the connection opens and LoadUsers succeeds. The user list is filled
    ''' from the same connection.
    ''' </summary>
    Friend Shared Function GetAllUsers() As UserListResponse
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim response As New UserListResponse(ErrorCode.Unknown, "")
        Using dbConn As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            Dim connErr As String = ""
            If OpenConnection(dbConn, connErr) Then
                If Not LoadUsers(dbConn, response.UserList) Then
                    response.SetError(ErrorCode.ProgramLogicError, "Failed to build user list.")
                Else
                    response.ClearError()
                End If
            Else
                response.SetError(ErrorCode.ProgramLogicError, "[GetUserList][SQL] Failed to establish connection to DB.")
            End If ' OpenConnection
        End Using ' dbConn
        ' The elapsed time is logged at Debug level on every path, including when the connection
        ' failed.
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Debug, "[GetAllUsers][SQL] Elapsed in ms: {0}", {sw.ElapsedMilliseconds.ToString()})
        Return response
    End Function

    '********************************************************************************************************
#End Region

End Class
