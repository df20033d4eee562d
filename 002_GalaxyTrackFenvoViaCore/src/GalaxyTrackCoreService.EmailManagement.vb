' Reads email settings and pack slip log rows from the GalaxyTrack database, reads customer data
' from a Sage 500 database, and writes processing results back to pack slip log rows. Each method
' opens its own short-lived SqlConnection through OpenConnection and runs command text held in a
' constant. Reader methods map columns by name, so column order does not matter and unrecognised
' columns are ignored. The Boolean methods return results through ByRef parameters and log
' exceptions instead of throwing. The Sage methods return response objects that carry an error
' code. GetPackSlipLog calls GetPackSlipLogs, and UpdatePackSlipError writes an outcome back
' against a row's PackListKey.
#Region "Imports statements"

Option Explicit On
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports Westwind.Utilities
Imports System.Net.Mail

Imports System.Data.SqlClient
Imports Westwind.Utilities.Sql

Imports GalaxyTrack.FenvoVia.Core.EmailManager

#End Region

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region "Public Interface"

#Region "EmailManagementFunctions - (Outgoing)"
    ''' <summary>
    ''' Returns True when the query ran, whether or not a row matched, so callers must test both the
    ''' result and whether r is Nothing. False means the connection did not open or an exception was
    ''' logged. Only the first row of the result set is read.
    ''' </summary>
    Friend Shared Function GetCustomerEmailRecord(ByVal custId As String, ByRef r As RenleTro.GalaxyTrack.FenvoVia.Core.CustomerEmailRecord) As Boolean

        ' Clearing r first means every path that returns False leaves it Nothing.
        r = Nothing

        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim ColumnName As String = String.Empty
                ' When OpenConnection fails, control falls through to Return False and nothing is
                ' logged here.
                If OpenConnection(conn, ColumnName) Then
                    Dim cmdText As String = spEmailCustomerGet
                    Using cmd As New SqlCommand(cmdText, conn)
                        cmd.Parameters.AddWithValue(parCustId, custId)
                        Using rdr As SqlDataReader = cmd.ExecuteReader()
                            If rdr.Read() Then
                                ' The constructor takes the configured reply-to, subject and body.
                                ' The loop below assigns a property only for columns present in
                                ' the result set, so a column missing from the result set keeps
                                ' its configured value.
                                r = New CustomerEmailRecord(App.Configuration.EmailReplyToEmailAddress, App.Configuration.EmailSubject, App.Configuration.EmailTextBody)
                                'dbColCustID
                                'dbColCustName
                                'dbColEmailAddresses
                                'dbColCCEmailAddresses
                                'dbColReplyTo
                                'dbColSubject
                                'dbColTextBody
                                'dbColCreated
                                'dbColModified
                                For idx As Integer = 0 To rdr.FieldCount - 1
                                    ' Mapping goes by column name, so a renamed column in the
                                    ' command's output is silently skipped instead of raising an
                                    ' error.
                                    ColumnName = rdr.GetName(idx)
                                    Select Case ColumnName
                                        Case dbColCustID
                                            r.CustID = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColCustName
                                            r.CustName = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColEmailAddresses
                                            r.EmailAddresses = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColCCEmailAddresses
                                            r.CCEmailAddresses = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColReplyTo
                                            r.ReplyToEmailAddress = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColSubject
                                            r.Subject = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColTextBody
                                            r.TextBody = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColCreated
                                            ' Date.MinValue is passed as the fallback for both
                                            ' date columns, so callers can compare against it to
                                            ' detect a missing date.
                                            r.CreatedDate = RenleTro.Data.SqlConnectionManager.GetDateValue(rdr.Item(idx), Date.MinValue)
                                        Case dbColModified
                                            r.ModifiedDate = RenleTro.Data.SqlConnectionManager.GetDateValue(rdr.Item(idx), Date.MinValue)

                                    End Select
                                Next
                            Else
                                ' Keeps r Nothing for an unmatched customer, and the method still
                                ' returns True below.
                                r = Nothing
                            End If
                            ' Returning inside the nested Using blocks still disposes the reader,
                            ' the command and the connection.
                            Return True
                        End Using
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' After logging, control reaches Return False, with r left as it stood when the
            ' exception occurred.
            AppLogger.LogMsg(LogLevel.Exception, String.Format("Exception in GetCustomerEmailRecord: {0}", ex))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetCustomerEmailRecord, but keys on an integer alert type and
    ''' seeds only the reply-to address from configuration.
    ''' </summary>
    Friend Shared Function GetAlertEmailRecord(ByVal alertType As Integer, ByRef r As RenleTro.GalaxyTrack.FenvoVia.Core.AlertEmailRecord) As Boolean

        r = Nothing

        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim ColumnName As String = String.Empty
                If OpenConnection(conn, ColumnName) Then
                    Dim cmdText As String = spEmailAlertGet
                    Using cmd As New SqlCommand(cmdText, conn)
                        cmd.Parameters.AddWithValue(parAlertType, alertType)
                        Using rdr As SqlDataReader = cmd.ExecuteReader()
                            If rdr.Read() Then
                                r = New AlertEmailRecord(App.Configuration.EmailReplyToEmailAddress)
                                'dbColAlertType
                                'dbColAlertDesc
                                'dbColEmailAddresses
                                'dbColCCEmailAddresses
                                'dbColReplyTo
                                'dbColCreated
                                'dbColModified
                                For idx As Integer = 0 To rdr.FieldCount - 1
                                    ColumnName = rdr.GetName(idx)
                                    Select Case ColumnName
                                        Case dbColAlertType
                                            ' -1 is passed as the fallback for the alert type
                                            ' column.
                                            r.emailAlertType = RenleTro.Data.SqlConnectionManager.GetIntegerValue(rdr.Item(idx), -1)
                                        Case dbColAlertDesc
                                            r.emailAlertDescription = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColEmailAddresses
                                            r.EmailAddresses = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColCCEmailAddresses
                                            r.CCEmailAddresses = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColReplyTo
                                            r.ReplyToEmailAddress = RenleTro.Data.SqlConnectionManager.GetStringValue(rdr.Item(idx), Nothing, True)
                                        Case dbColCreated
                                            r.CreatedDate = RenleTro.Data.SqlConnectionManager.GetDateValue(rdr.Item(idx), Date.MinValue)
                                        Case dbColModified
                                            r.ModifiedDate = RenleTro.Data.SqlConnectionManager.GetDateValue(rdr.Item(idx), Date.MinValue)

                                    End Select
                                Next
                            Else
                                r = Nothing
                            End If
                            Return True
                        End Using
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' The log text names GetEmailAlertRecord, so search the logs by that name when tracing
            ' failures of this method.
            AppLogger.LogMsg(LogLevel.Exception, String.Format("Exception in GetEmailAlertRecord: {0}", ex))
        End Try
        Return False
    End Function
    ''' <summary>
    ''' No Try block wraps this method, so an exception raised by the connection or by
    ''' TryGetCustomer reaches the caller instead of becoming an error response.
    ''' </summary>
    Friend Shared Function GetSageCustomer(ByVal CustId As String) As RenleTro.GalaxyTrack.FenvoVia.Core.SageCustomerResponse
        Dim timer As Stopwatch = Stopwatch.StartNew
        ' The response starts in System_Error state, and each branch below either clears it or
        ' replaces it with a Database_Error.
        Dim resp As New SageCustomerResponse(ErrorCode.System_Error, "Unspecified error.")
        Using conn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            Dim ColumnName As String = String.Empty
            If OpenConnection(conn, ColumnName) Then
                ' TryGetCustomer is handed resp.Customer as the place to put the customer and
                ' reports success through its return value.
                If TryGetCustomer(conn, CustId, resp.Customer) Then
                    resp.ClearError()
                Else
                    resp.SetError(ErrorCode.Database_Error, "Database Error.")
                End If
            Else
                resp.SetError(ErrorCode.Database_Error, "Unable to open database connection.")
            End If
        End Using

        timer.Stop()
        ' The timing is logged at Debug level whether or not the call succeeded, and it includes
        ' the time taken to open the connection.
        AppLogger.LogMsg(LogLevel.Debug, String.Format("GetSageCustomerRecord({0}) function call took {1}ms to retrieve.", CustId, timer.ElapsedMilliseconds))
        Return resp
    End Function
    ''' <summary>
    ''' Mirrors GetSageCustomer for the whole customer list, with the same error states and timing
    ''' log and no exception handling.
    ''' </summary>
    Friend Shared Function GetSageCustomerList() As RenleTro.GalaxyTrack.FenvoVia.Core.SageCustomerListResponse
        Dim timer As Stopwatch = Stopwatch.StartNew
        Dim resp As New SageCustomerListResponse(ErrorCode.System_Error, "Unspecified error.")
        Using conn As New SqlConnection(GlobalFunctions.GetSage500ConnectionString())
            Dim ColumnName As String = String.Empty
            If OpenConnection(conn, ColumnName) Then
                If LoadCustomers(conn, resp.CustomerList) Then
                    resp.ClearError()
                Else
                    resp.SetError(ErrorCode.Database_Error, "Database Error.")
                End If
            Else
                resp.SetError(ErrorCode.Database_Error, "Unable to open database connection.")
            End If
        End Using

        timer.Stop()
        AppLogger.LogMsg(LogLevel.Debug, String.Format("GetSageCustomerList() function call took {0}ms to retrieve.", timer.ElapsedMilliseconds))
        Return resp
    End Function
#End Region

#Region "EmailMgtFunctions - (Incoming)"

    ''' <summary>
    ''' Asks the command for up to count rows. Rows go into a SortedList keyed by PackListKey, so
    ''' logs comes back in ascending key order whatever order the query returns. Returns True only
    ''' when at least one row was read. A null key or a duplicate key (Add throws) ends the read
    ''' with False and an empty list.
    ''' </summary>
    Friend Shared Function GetPackSlipLogs(ByVal count As Integer, ByRef logs As List(Of PackSlipLog)) As Boolean

        ' logs is always a new list, so even on failure callers never receive Nothing.
        logs = New List(Of PackSlipLog)

        Dim pslList As New SortedList(Of Long, PackSlipLog)

        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim ColumnName As String = String.Empty
                If OpenConnection(conn, ColumnName) Then
                    Dim cmdText As String = spEmailPackSlipLogsGet
                    Using cmd As New SqlCommand(cmdText, conn)
                        cmd.Parameters.AddWithValue(parRowCount, count)
                        Using sdr As SqlDataReader = cmd.ExecuteReader()
                            While (sdr.Read())
                                Dim r As New PackSlipLog

                                For i As Integer = 0 To sdr.FieldCount - 1
                                    ColumnName = sdr.GetName(i)
                                    Select Case ColumnName
                                        Case dbColPackListKey
                                            ' A null key would otherwise become the -1 fallback
                                            ' and enter the sorted list. Instead, the whole read
                                            ' stops, and rows already gathered are discarded.
                                            If Convert.IsDBNull(sdr.Item(i)) Then
                                                AppLogger.LogMsg(LogLevel.Exception, "GalaxyTrackCoreService:GetPackSlipLogs() - PackListKey not set, abandoning process.")
                                                Return False
                                            End If
                                            r.PackListKey = RenleTro.Data.SqlConnectionManager.GetLongValue(sdr.Item(i), -1L)
                                        Case dbColPrintTime
                                            r.PrintTime = RenleTro.Data.SqlConnectionManager.GetDateValue(sdr.Item(i), Date.MinValue)
                                        Case dbColCustID
                                            r.CustID = RenleTro.Data.SqlConnectionManager.GetStringValue(sdr.Item(i), Nothing, False)
                                        Case dbColSalesOrder
                                            r.SalesOrder = RenleTro.Data.SqlConnectionManager.GetStringValue(sdr.Item(i), String.Empty, False)
                                        Case dbColFileName
                                            r.FileName = RenleTro.Data.SqlConnectionManager.GetStringValue(sdr.Item(i), Nothing, True)
                                        Case dbColFullPathFileName
                                            r.FullPathFileName = RenleTro.Data.SqlConnectionManager.GetStringValue(sdr.Item(i), Nothing, True)
                                        Case dbColLocalCopy
                                            r.LocalCopy = RenleTro.Data.SqlConnectionManager.GetBooleanValue(sdr.Item(i), False)
                                        Case dbColProcessTimestamp
                                            r.ProcessTimestamp = RenleTro.Data.SqlConnectionManager.GetDateValue(sdr.Item(i), Date.MinValue)
                                        Case dbColErrorCode
                                            r.ErrorCode = RenleTro.Data.SqlConnectionManager.GetIntegerValue(sdr.Item(i), -1)
                                        Case dbColErrorMsg
                                            r.ErrorMsg = RenleTro.Data.SqlConnectionManager.GetStringValue(sdr.Item(i), Nothing, True)
                                    End Select
                                Next
                                ' SortedList.Add throws ArgumentException on a repeated key. The
                                ' Catch below then logs it and the method returns False.
                                pslList.Add(r.PackListKey, r)
                            End While
                        End Using
                    End Using
                End If
            End Using
            ' Rows are copied out only after the connection is disposed, and only when the whole
            ' read succeeded.
            logs.AddRange(pslList.Values)
            ' `And` evaluates both operands. Because logs was assigned at method entry, the result
            ' depends only on whether any rows were read.
            Return logs IsNot Nothing And logs.Count > 0
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exception, String.Format("Exception in GetPackSlipLogs: {0}", ex))
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Requests a single row, so r is whichever row the command returns first. Returns True exactly
    ''' when a log was obtained, and r stays Nothing otherwise.
    ''' </summary>
    Friend Shared Function GetPackSlipLog(ByRef r As PackSlipLog) As Boolean
        Dim logs As List(Of PackSlipLog) = Nothing

        r = Nothing

        ' For example, with count 1 and one returned row, logs holds one entry and logs(0) is that
        ' row. With no rows, GetPackSlipLogs returns False and logs(0) is never touched.
        If GetPackSlipLogs(1, logs) Then
            r = logs(0)
        End If
        Return r IsNot Nothing
    End Function
    ''' <summary>
    ''' Records the outcome of processing one pack slip log row: error code, message and the current
    ''' local time. Returns True only when exactly one row was affected. An unknown pslId affects
    ''' zero rows and returns False, and exceptions are logged and also return False.
    ''' </summary>
    Friend Shared Function UpdatePackSlipError(ByVal pslId As Long, ByVal errorCode As Integer, ByVal errorMsg As String) As Boolean
        Dim result As Boolean = False

        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim ColumnName As String = String.Empty
                If OpenConnection(conn, ColumnName) Then
                    Dim cmdText As String = spEmailPackSlipLogUpdate
                    Using cmd As New SqlCommand(cmdText, conn)
                        ' The process timestamp comes from this machine's local clock (Date.Now),
                        ' not from the database server.
                        cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter(parColProcessTimestamp, Date.Now, False))
                        cmd.Parameters.AddWithValue(parColErrorCode, errorCode)
                        ' 5000 is passed as the parameter length for the message.
                        cmd.Parameters.Add(RenleTro.Data.SqlConnectionManager.AsSqlParameter(parColErrorMsg, errorMsg, 5000, True))
                        cmd.Parameters.AddWithValue(parPackListKey, pslId)
                        ' ExecuteNonQuery returns the number of affected rows. If the command
                        ' suppresses row counts, SQL Server reports -1, and this method then
                        ' returns False even when the update happened.
                        result = cmd.ExecuteNonQuery() = 1
                    End Using
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exception, String.Format("Exception in UpdatePackSlipLog: {0}", ex))
        End Try
        Return result
    End Function

#End Region

#End Region

End Class
