' Options dialog that loads the SMTP server settings from DBManager into text boxes when it opens.
' When OK is pressed and VerifyForm passes, it builds an SMTPInfo from those boxes, saves it
' through DBManager, writes the app configuration and closes. Cancel closes without saving, and
' the refresh button reloads the fields, discarding any edits.
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class frmOptions

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base call raises the Load event, so Load handlers run before the fields are filled.
        MyBase.OnLoad(e)

        LoadForm()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Not VerifyForm() Then
            Return
        End If

        UpdateForm()
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub LoadForm()
        LoadSMTPSettings()
    End Sub

    Private Sub LoadSMTPSettings()
        Dim smtp As SMTPSettingsResponse = DBManager.GetSMTPServerSettings()
        ' A failed load disables the SMTP group so the unfilled fields can't be edited; a later
        ' successful refresh enables it again.
        grpSMTPServer.Enabled = Not smtp.IsError
        If smtp.IsError Then
            MessageBox.Show(String.Format("Could not load the SMTP server settings.{0}{1}", vbCrLf, smtp.ErrMsg), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Else
            txtSMTPServer.Text = smtp.Info.SMTPServer
            txtSMTPPort.Text = CStr(smtp.Info.SMTPPort)
            txtSMTPUserName.Text = smtp.Info.SMTPUserName
            txtSMTPPassword.Text = smtp.Info.SMTPPassword
        End If
    End Sub

    Private Function VerifyForm() As Boolean
        Return True
    End Function


    Private Sub UpdateForm()
        DBManager.UpdateSMTPServerSettings(New SMTPInfo(txtSMTPServer.Text,
                                                       CInt(txtSMTPPort.Text),
                                                       txtSMTPUserName.Text,
                                                       txtSMTPPassword.Text))

        ' The configuration is written only after the database update returns.
        App.Configuration.Write()
    End Sub

    Private Sub btnGalaxyTrackTestSqlConnectionString_Click(sender As Object, e As EventArgs) Handles btnGalaxyTrackTestSqlConnectionString.Click
    End Sub
    
    Private Sub chkGalaxyTrackUseSqlLogin_CheckedChanged(sender As Object, e As EventArgs) Handles chkGalaxyTrackUseSqlLogin.CheckedChanged
        ' The SQL login panel is editable only while the checkbox is checked.
        pnlSnapshotSQLLogin.Enabled = chkGalaxyTrackUseSqlLogin.Checked
    End Sub

   
    Private Sub btnRefreshSMTPSettings_Click(sender As Object, e As EventArgs) Handles btnRefreshSMTPSettings.Click
        LoadSMTPSettings()
    End Sub

    Private Sub btnSMTPTestConnection_Click(sender As Object, e As EventArgs) Handles btnSMTPTestConnection.Click

    End Sub
End Class
