Option Strict On
Option Explicit On

' Names of the e-mail statements, their parameters and the columns they return (procedures in
' Database\GalaxyTrack.sql). The rest of EmailManager is in its other partial file.
Partial Public Class EmailManager

    Friend Const spEmailCustomerGet As String = "EXEC dbo.spEmailCustomerGet @CustID = @CustID"
    Friend Const spEmailAlertGet As String = "EXEC dbo.spEmailAlertGet @AlertType = @AlertType"
    Friend Const spEmailPackSlipLogsGet As String = "EXEC dbo.spEmailPackSlipLogsGet @RowCount = @RowCount"
    Friend Const spEmailPackSlipLogUpdate As String =
        "EXEC dbo.spEmailPackSlipLogUpdate @ProcessTimestamp = @ProcessTimestamp, @ErrorCode = @ErrorCode, @ErrorMsg = @ErrorMsg, @PackListKey = @PackListKey"

    Friend Const parCustId As String = "@CustID"
    Friend Const parAlertType As String = "@AlertType"
    Friend Const parRowCount As String = "@RowCount"
    Friend Const parPackListKey As String = "@PackListKey"
    Friend Const parColProcessTimestamp As String = "@ProcessTimestamp"
    Friend Const parColErrorCode As String = "@ErrorCode"
    Friend Const parColErrorMsg As String = "@ErrorMsg"

    Friend Const dbColCustID As String = "CustID"
    Friend Const dbColCustName As String = "CustName"
    Friend Const dbColEmailAddresses As String = "EmailAddresses"
    Friend Const dbColCCEmailAddresses As String = "CCEmailAddresses"
    Friend Const dbColReplyTo As String = "ReplyToEmailAddress"
    Friend Const dbColSubject As String = "Subject"
    Friend Const dbColTextBody As String = "TextBody"
    Friend Const dbColCreated As String = "CreatedDate"
    Friend Const dbColModified As String = "LastProcessed"
    Friend Const dbColAlertType As String = "AlertType"
    Friend Const dbColAlertDesc As String = "AlertDesc"
    Friend Const dbColPackListKey As String = "PackListKey"
    Friend Const dbColPrintTime As String = "PrintTime"
    Friend Const dbColSalesOrder As String = "SalesOrder"
    Friend Const dbColFileName As String = "FileName"
    Friend Const dbColFullPathFileName As String = "FullPathFileName"
    Friend Const dbColLocalCopy As String = "LocalCopy"
    Friend Const dbColProcessTimestamp As String = "ProcessTimestamp"
    Friend Const dbColErrorCode As String = "ErrorCode"
    Friend Const dbColErrorMsg As String = "ErrorMsg"

End Class
