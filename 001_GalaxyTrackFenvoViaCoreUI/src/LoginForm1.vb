Imports RenleTro.Utility
Imports RenleTro.Windows.Forms
Imports RenleTro.GalaxyTrack.FenvoVia.Core

''' <summary>
''' Login dialog that lists active user records in a combo box, takes a password, and checks it by
''' hashing it and comparing the result with the chosen record's stored UserPin. The list is rebuilt
''' whenever it is replaced, and the entry whose UserName equals the name given to the constructor
''' is preselected. A validator created in OnLoad keeps OK enabled only while the password is not
''' blank. OK raises UserLoginAttempted with the outcome and closes with DialogResult.OK on a match,
''' while Cancel closes with DialogResult.Cancel.
''' </summary>
Public Class LoginForm1
    Private mLastUsername As String
    Private mLastSaveUserName As String
    Private mFormValidator As FormValidator
    Private mUserList As New List(Of UserRecord)
    Private mSelectedUserRecord As UserRecord = Nothing
    Public Delegate Sub UserLoginAttemptedDelegate(Sender As Control, Success As Boolean)
    Public Event UserLoginAttempted As UserLoginAttemptedDelegate

    Public Sub New(LastUserName As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mLastUsername = LastUserName

        ' mUserList is still empty here, so the combo starts empty with nothing selected until
        ' SetUserList is called.
        LoadUserNames()
    End Sub

    Public ReadOnly Property SelectedUser() As UserRecord
        Get
            Return mSelectedUserRecord
        End Get
    End Property

    ''' <summary>
    ''' Set the list of users that can be picked
    ''' </summary>
    ''' <param name="List"></param>
    Public Sub SetUserList(List As List(Of UserRecord))
        ' Clearing first means passing Nothing empties the picker instead of keeping the old
        ' users.
        mUserList.Clear()
        If List IsNot Nothing Then
            mUserList.AddRange(List)
        End If
        LoadUserNames()
    End Sub

    Public Sub ClearSelected()
        mSelectedUserRecord = Nothing
        txtPassword.Text = Nothing
        cbUserName.SelectedIndex = -1
    End Sub

    Private Sub LoadUserNames()
        Me.SuspendLayout()
        Dim SelectIndex As Integer = -1
        Dim CurrentIndex As Integer = -1
        Dim Items As DevExpress.XtraEditors.Controls.ComboBoxItemCollection = cbUserName.Properties.Items
        Items.BeginUpdate()
        Try
            Items.Clear()
            For Each Item In mUserList
                ' Inactive records are skipped, so combo indices differ from list indices: if the
                ' second of three records is inactive, the third lands at index 1.
                If Item.Active Then
                    CurrentIndex = Items.Add(Item)
                    ' If several active records share the last user name, the later one is
                    ' selected.
                    If mLastUsername = Item.UserName Then SelectIndex = CurrentIndex
                End If
            Next
        Catch ex As Exception

        Finally
            Items.EndUpdate()
        End Try

        ' SelectIndex stays -1 when no active record matches, leaving nothing selected.
        cbUserName.SelectedIndex = SelectIndex
        Me.ResumeLayout()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Built here rather than in the constructor, so btnOK_Click relies on the form having
        ' loaded.
        mFormValidator = New FormValidator()
        AddHandler mFormValidator.ControlValidated, AddressOf ValidationStatusChanged
        mFormValidator.AddNotBlank(txtPassword, "")
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If mFormValidator.AllControlsAreValid Then
            Dim StringHash As String = Security.EncryptStringHMACSHA256AsBase64(txtPassword.Text, "YOUR_PIN_HASH_KEY")
            ' With no user selected, the click does nothing and no event is raised.
            If mSelectedUserRecord IsNot Nothing Then
                If mSelectedUserRecord.UserPin = StringHash Then
                    RaiseEvent UserLoginAttempted(Me, True)
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    RaiseEvent UserLoginAttempted(Me, False)
                    ' This error stays until the password text changes.
                    Me.DxErrorProvider1.SetError(Me.txtPassword, "Password values don't match")
                End If
            End If

        End If
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ValidationStatusChanged(Control As Control, Valid As Boolean)
        Me.btnOK.Enabled = mFormValidator.AllControlsAreValid
    End Sub

    Private Sub cbUserName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbUserName.SelectedIndexChanged
        Dim Box As DevExpress.XtraEditors.ComboBoxEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
        ' SelectedItem is Nothing at index -1, which clears the selected record.
        mSelectedUserRecord = CType(Box.SelectedItem, UserRecord)
    End Sub

    Private Sub txtPassword_EditValueChanged(sender As Object, e As EventArgs) Handles txtPassword.EditValueChanged
        Me.DxErrorProvider1.ClearErrors()
    End Sub

End Class
