Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Threading
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MimeKit
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Threading

''' <summary>
''' Sends the pending e-mail alerts (EmailAlert rows not yet processed) and the pack-slip e-mails (PackSlipLog rows
''' not yet processed) over SMTP, and records each outcome on its row: error code 0 and an empty message when sent.
''' Wakes when the station service reports a printed pack slip or a new alert, and polls every PollInterval_ms.
''' The statement, parameter and column names it shares with GalaxyTrackCoreService are in the other partial file.
''' </summary>
Partial Public Class EmailManager
    Inherits ThreadManager

#Region "Constants"

    Private Const PollInterval_ms As Integer = 30000
    Private Const PackSlipBatchSize As Integer = 20
    Private Const SmtpTimeout_ms As Integer = 60000

    ' Outcome codes stored in ErrorCode of EmailAlert and PackSlipLog.
    Private Const EmailResultSent As Integer = 0
    Private Const EmailResultNoRecipients As Integer = 1
    Private Const EmailResultSentWithoutAttachment As Integer = 2
    Private Const EmailResultSendFailed As Integer = 3
    Private Const EmailResultNoSender As Integer = 4
    ''' <summary>Not stored: the SMTP server could not be reached or refused the sign-in; the item stays pending.</summary>
    Private Const EmailResultRetryLater As Integer = -1

    ''' <summary>Alerts not yet processed, oldest first.</summary>
    Private Const SqlPendingEmailAlertKeys As String =
        "SELECT EmailAlertKey FROM dbo.EmailAlert WHERE ProcessTime IS NULL ORDER BY EmailAlertKey"

#End Region

#Region "Class Variables"

    Private ReadOnly mWakeEvent As New AutoResetEvent(False)

#End Region

#Region "Main Thread"

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "EmailManager"
        End Get
    End Property

    Protected Overrides Sub ThreadMain()
        AddHandler GalaxyTrackCoreService.PackSlipPrinted, AddressOf OnPackSlipPrinted
        AddHandler GalaxyTrackCoreService.EmailAlertAdded, AddressOf OnEmailAlertAdded
        Try
            Dim waitHandles() As WaitHandle = New WaitHandle() {ShutdownEvent, mWakeEvent}
            Do
                Try
                    ProcessEmailAlerts()
                    ProcessPackSlips()
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, "EmailManager: processing failed: {0}", ex)
                End Try
                If WaitHandle.WaitAny(waitHandles, PollInterval_ms) = 0 Then Exit Do
            Loop
        Finally
            RemoveHandler GalaxyTrackCoreService.PackSlipPrinted, AddressOf OnPackSlipPrinted
            RemoveHandler GalaxyTrackCoreService.EmailAlertAdded, AddressOf OnEmailAlertAdded
        End Try
    End Sub

    Private ReadOnly Property IsShuttingDown As Boolean
        Get
            Return ShutdownEvent.WaitOne(0)
        End Get
    End Property

    Private Sub OnPackSlipPrinted(sender As Object, e As PackSlipEventArgs)
        mWakeEvent.Set()
    End Sub

    Private Sub OnEmailAlertAdded(sender As Object, e As EmailAlertEventArgs)
        mWakeEvent.Set()
    End Sub

#End Region

#Region "E-mail Alerts"

    ''' <summary>
    ''' Sends every unprocessed alert to the recipients set up for its alert type. An alert whose recipients cannot
    ''' be read (database error) stays pending for the next pass.
    ''' </summary>
    Private Sub ProcessEmailAlerts()
        For Each key In GetPendingEmailAlertKeys()
            If IsShuttingDown Then Exit For
            Dim alerts As List(Of EmailAlertObservation) = Nothing
            If Not GalaxyTrackCoreService.LoadEmailAlerts(key, alerts) Then Continue For
            Dim alert As EmailAlertObservation = alerts(0)

            Dim recipients As AlertEmailRecord = Nothing
            If Not GalaxyTrackCoreService.GetAlertEmailRecord(CInt(alert.AlertType), recipients) Then Exit For

            Dim errCode As Integer
            Dim errMsg As String
            If recipients Is Nothing OrElse String.IsNullOrWhiteSpace(recipients.EmailAddresses) Then
                errCode = EmailResultNoRecipients
                errMsg = String.Format("No e-mail recipients are set up for alert type {0}.", alert.AlertType)
            Else
                Dim ccList As List(Of String) = If(String.IsNullOrWhiteSpace(recipients.CCEmailAddresses), Nothing, recipients.CCEmailAddressList)
                Dim result = SendEmail(recipients.EmailAddressList, ccList, recipients.ReplyToEmailAddress,
                                       alert.EmailSubject, alert.EmailBody, alert.EmailAttachment)
                errCode = result.Key
                errMsg = result.Value
            End If

            If errCode = EmailResultRetryLater Then
                AppLogger.LogMsg(LogLevel.Warning, "EmailManager: alert {0} left pending: {1}", alert.alertKey, errMsg)
                Exit For
            ElseIf errCode = EmailResultSent Then
                AppLogger.LogMsg(LogLevel.Info, "EmailManager: alert {0} ({1}) sent to {2}.", alert.alertKey, alert.AlertType, recipients.EmailAddresses)
            Else
                AppLogger.LogMsg(LogLevel.Warning, "EmailManager: alert {0} ({1}): {2}", alert.alertKey, alert.AlertType, errMsg)
            End If
            If Not GalaxyTrackCoreService.SaveEmailAlertLog(alert.alertKey, errCode, errMsg) Then
                AppLogger.LogMsg(LogLevel.Error, "EmailManager: the outcome of alert {0} could not be saved.", alert.alertKey)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>The keys of the alerts not yet processed; empty when the database cannot be read.</summary>
    Private Shared Function GetPendingEmailAlertKeys() As List(Of Integer)
        Dim keys As New List(Of Integer)
        Try
            Using conn As New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
                Dim errMsg As String = ""
                If GalaxyTrackCoreService.OpenConnection(conn, errMsg) Then
                    Using cmd As New SqlCommand(SqlPendingEmailAlertKeys, conn)
                        Using rdr As SqlDataReader = cmd.ExecuteReader()
                            While rdr.Read()
                                If Not Convert.IsDBNull(rdr(0)) Then keys.Add(Convert.ToInt32(rdr(0)))
                            End While
                        End Using
                    End Using
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EmailManager: pending e-mail alerts could not be read: {0}", ex.Message)
        End Try
        Return keys
    End Function

#End Region

#Region "Pack Slips"

    ''' <summary>
    ''' E-mails each unprocessed pack slip to its customer's pack-list addresses with the slip attached. A slip
    ''' whose customer record cannot be read (database error) stays pending for the next pass.
    ''' </summary>
    Private Sub ProcessPackSlips()
        Dim logs As List(Of PackSlipLog) = Nothing
        Do While Not IsShuttingDown AndAlso GalaxyTrackCoreService.GetPackSlipLogs(PackSlipBatchSize, logs)
            For Each log In logs
                If IsShuttingDown Then Return
                Dim customer As CustomerEmailRecord = Nothing
                If Not GalaxyTrackCoreService.GetCustomerEmailRecord(log.CustID, customer) Then Return

                Dim errCode As Integer
                Dim errMsg As String
                If customer Is Nothing OrElse String.IsNullOrWhiteSpace(customer.EmailAddresses) Then
                    errCode = EmailResultNoRecipients
                    errMsg = String.Format("No pack-list e-mail is set up for customer {0}.", log.CustID)
                Else
                    Dim ccList As List(Of String) = If(String.IsNullOrWhiteSpace(customer.CCEmailAddresses), Nothing, customer.CCEmailAddressList)
                    Dim subject As String = If(String.IsNullOrWhiteSpace(customer.Subject), App.Configuration.EmailSubject, customer.Subject)
                    Dim body As String = If(String.IsNullOrWhiteSpace(customer.TextBody), App.Configuration.EmailTextBody, customer.TextBody)
                    Dim replyTo As String = If(String.IsNullOrWhiteSpace(customer.ReplyToEmailAddress), App.Configuration.EmailReplyToEmailAddress, customer.ReplyToEmailAddress)
                    Dim result = SendEmail(customer.EmailAddressList, ccList, replyTo, subject, body, PackSlipFilePath(log))
                    errCode = result.Key
                    errMsg = result.Value
                End If

                If errCode = EmailResultRetryLater Then
                    AppLogger.LogMsg(LogLevel.Warning, "EmailManager: pack slip {0} left pending: {1}", log.PackListKey, errMsg)
                    Return
                ElseIf errCode = EmailResultSent Then
                    AppLogger.LogMsg(LogLevel.Info, "EmailManager: pack slip {0} sent to {1}.", log, customer.EmailAddresses)
                Else
                    AppLogger.LogMsg(LogLevel.Warning, "EmailManager: pack slip {0}: {1}", log, errMsg)
                End If
                If Not GalaxyTrackCoreService.UpdatePackSlipError(log.PackListKey, errCode, errMsg) Then
                    AppLogger.LogMsg(LogLevel.Error, "EmailManager: the outcome of pack slip {0} could not be saved.", log.PackListKey)
                    Return
                End If
            Next
            If logs.Count < PackSlipBatchSize Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The slip's file. InsertPackSlipLog stores "c:\dir\f.pdf" (lower-case drive) as "c\dir\f.pdf"; such a path is
    ''' given its colon back when the stored one does not exist.
    ''' </summary>
    Private Shared Function PackSlipFilePath(log As PackSlipLog) As String
        Dim path As String = log.FullPathFileName
        If String.IsNullOrWhiteSpace(path) Then Return path
        If Not System.IO.File.Exists(path) AndAlso System.Text.RegularExpressions.Regex.IsMatch(path, "^[a-z]\\") Then
            Dim withColon As String = path.Substring(0, 1) & ":" & path.Substring(1)
            If System.IO.File.Exists(withColon) Then Return withColon
        End If
        Return path
    End Function

#End Region

#Region "Sending"

    ''' <summary>
    ''' Sends one message with the service's SMTP settings (those the Options screen saves). The attachment is added
    ''' when its file exists; otherwise the message goes without it and the result says so. Returns the outcome code
    ''' and message (EmailResultSent and "" when sent; EmailResultRetryLater when the server could not be reached,
    ''' refused the sign-in or dropped the connection, which the callers do not store).
    ''' </summary>
    Private Shared Function SendEmail(toList As List(Of String), ccList As List(Of String), replyTo As String,
                                      subject As String, body As String, attachmentPath As String) As KeyValuePair(Of Integer, String)
        Try
            Dim smtp As SMTPInfo = GetSmtpSettings()

            ' The sender: the SMTP user when it is an address, else the configured reply-to address, else this one's.
            Dim sender As String = Nothing
            If smtp.SMTPUserName IsNot Nothing AndAlso smtp.SMTPUserName.Contains("@") Then
                sender = smtp.SMTPUserName
            ElseIf Not String.IsNullOrWhiteSpace(App.Configuration.EmailReplyToEmailAddress) Then
                sender = App.Configuration.EmailReplyToEmailAddress
            ElseIf Not String.IsNullOrWhiteSpace(replyTo) Then
                sender = replyTo
            End If
            If String.IsNullOrWhiteSpace(sender) Then
                Return MakeResult(EmailResultNoSender, "No sender address: set the SMTP user name to an e-mail address or set the reply-to address.")
            End If

            Dim msg As New MimeMessage()
            msg.From.Add(MailboxAddress.Parse(sender.Trim()))
            For Each address In toList
                If Not String.IsNullOrWhiteSpace(address) Then msg.To.Add(MailboxAddress.Parse(address.Trim()))
            Next
            If msg.To.Count = 0 Then Return MakeResult(EmailResultNoRecipients, "No valid recipient address.")
            If ccList IsNot Nothing Then
                For Each address In ccList
                    If Not String.IsNullOrWhiteSpace(address) Then msg.Cc.Add(MailboxAddress.Parse(address.Trim()))
                Next
            End If
            If Not String.IsNullOrWhiteSpace(replyTo) Then msg.ReplyTo.Add(MailboxAddress.Parse(replyTo.Trim()))
            msg.Subject = If(subject, "")

            Dim builder As New BodyBuilder() With {.TextBody = If(body, "")}
            Dim attachmentMissing As Boolean = False
            If Not String.IsNullOrWhiteSpace(attachmentPath) Then
                If System.IO.File.Exists(attachmentPath) Then
                    builder.Attachments.Add(attachmentPath)
                Else
                    attachmentMissing = True
                End If
            End If
            msg.Body = builder.ToMessageBody()

            Using client As New SmtpClient()
                client.Timeout = SmtpTimeout_ms
                Try
                    client.Connect(smtp.SMTPServer, smtp.SMTPPort, SecureSocketOptions.Auto)
                    If Not String.IsNullOrWhiteSpace(smtp.SMTPUserName) Then
                        client.Authenticate(smtp.SMTPUserName, If(smtp.SMTPPassword, ""))
                    End If
                Catch ex As Exception
                    Return MakeResult(EmailResultRetryLater, String.Format("SMTP server {0}:{1}: {2}", smtp.SMTPServer, smtp.SMTPPort, ex.Message))
                End Try
                Try
                    client.Send(msg)
                Catch ex As SmtpCommandException
                    ' The server refused this message (e.g. a recipient): stored as this item's failure.
                    Return MakeResult(EmailResultSendFailed, String.Format("Sending failed: {0}", ex.Message))
                Catch ex As Exception
                    Return MakeResult(EmailResultRetryLater, String.Format("SMTP server {0}:{1}: {2}", smtp.SMTPServer, smtp.SMTPPort, ex.Message))
                End Try
                Try
                    client.Disconnect(True)
                Catch ex As Exception
                    ' The message is already accepted.
                End Try
            End Using

            If attachmentMissing Then
                Return MakeResult(EmailResultSentWithoutAttachment, String.Format("Sent without the attachment: file not found: {0}", attachmentPath))
            End If
            Return MakeResult(EmailResultSent, "")
        Catch ex As Exception
            Return MakeResult(EmailResultSendFailed, String.Format("Sending failed: {0}", ex.Message))
        End Try
    End Function

    Private Shared Function MakeResult(code As Integer, message As String) As KeyValuePair(Of Integer, String)
        Return New KeyValuePair(Of Integer, String)(code, message)
    End Function

    ''' <summary>
    ''' The SMTP settings as the UI service reads them for the Options screen (the password decrypted). Should that
    ''' fail (a password not stored by the Options screen), the configuration is taken as it stands.
    ''' </summary>
    Private Shared Function GetSmtpSettings() As SMTPInfo
        Try
            Dim resp As SMTPSettingsResponse = New GalaxyTrackCoreUIService().GetSMTPServerSettings()
            If resp IsNot Nothing AndAlso resp.Info IsNot Nothing Then Return resp.Info
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, "EmailManager: the stored SMTP password could not be decrypted ({0}); using it as stored.", ex.Message)
        End Try
        Return New SMTPInfo(App.Configuration.SMTPServer, App.Configuration.SMTPPort, App.Configuration.SMTPUserName, App.Configuration.SMTPPassword)
    End Function

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' One printed pack slip (a PackSlipLog row) waiting to be e-mailed to its customer.
    ''' </summary>
    Public Class PackSlipLog
        Public PackListKey As Long
        Public PrintTime As Date
        Public CustID As String
        Public SalesOrder As String
        Public FileName As String
        Public FullPathFileName As String
        Public LocalCopy As Boolean
        Public ProcessTimestamp As Date
        Public ErrorCode As Integer
        Public ErrorMsg As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A slip as the station reports it printed: Data is the full path of the slip's file. LocalCopy tells
        ''' whether the service can reach that file.
        ''' </summary>
        Public Sub New(PrintTime As Date, CustID As String, SalesOrder As String, Data As String)
            Me.PrintTime = PrintTime
            Me.CustID = CustID
            Me.SalesOrder = SalesOrder
            Me.FullPathFileName = If(Data, "").Trim()
            Dim cut As Integer = Me.FullPathFileName.LastIndexOfAny(New Char() {"\"c, "/"c})
            Me.FileName = Me.FullPathFileName.Substring(cut + 1)
            Try
                Me.LocalCopy = Me.FullPathFileName.Length > 0 AndAlso System.IO.File.Exists(Me.FullPathFileName)
            Catch
                Me.LocalCopy = False
            End Try
            Me.ErrorCode = 0
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("PackListKey:{0}, PrintTime:{1}, CustID:{2}, SalesOrder:{3}, FullPathFileName:{4}", PackListKey, PrintTime, CustID, SalesOrder, FullPathFileName)
        End Function
    End Class

    ''' <summary>
    ''' Carries the pack slip just printed (GalaxyTrackCoreService.PackSlipPrinted).
    ''' </summary>
    Public Class PackSlipEventArgs
        Inherits EventArgs

        Public ReadOnly Property PackSlip As PackSlipLog

        Public Sub New(log As PackSlipLog)
            PackSlip = log
        End Sub
    End Class

#End Region

End Class
