' Dialog for creating or editing a UserRecord. A null record means a new user: the name can be
' edited and a PIN is required. An existing record locks the name and allows a blank PIN. On OK,
' the regex validators and a duplicate-name check must all pass before the fields are written into
' UserRec and the dialog returns OK.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Windows.Forms
Imports RenleTro.Utility

Public Class frmEditUser

	Const nameValidationRegex As String = "^[A-Za-z0-9 _-]{1,50}$"
	''' <summary>
	''' Accepts exactly four digits, so 1234 passes and 12345 fails.
	''' </summary>
	Const sixDigitRegex As String = "^\d{4}$"
	''' <summary>
	''' Also matches an empty string, so an edit may leave the PIN blank.
	''' </summary>
	Const sixDigitNullableRegex As String = "^$|^\d{4}$"

	Public Property UserRec As UserRecord
	Private ReadOnly UserList As List(Of UserRecord)

	Private myValidator As FormValidator
	Private myValidatorPIN As FormValidator
	Private _IsNewUser As Boolean = False

	Sub New(ByVal UserRec As UserRecord, ByVal UserList As List(Of UserRecord))
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.UserRec = UserRec
		Me.UserList = UserList
	End Sub

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

		Me.Text = If(UserRec Is Nothing, "New", "Edit") & " User"
		InitValidators()
	End Sub

	Private Sub Validateinputs(sender As Object, e As EventArgs) Handles btnOK.Click
		If myValidator.AllControlsAreValid AndAlso AdditionalValidation Then
			SaveToRecord()
			Me.DialogResult = Windows.Forms.DialogResult.OK
			Me.Close()
		End If

	End Sub

	Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub


	Private Sub UpdateOKButtonStatus(cntrl As Control, controlValid As Boolean)
		' OK is enabled or disabled by the validity of whichever control raised the event.
		btnOK.Enabled = controlValid
	End Sub

	Private Sub InitValidators()
		myValidator = New FormValidator
		AddHandler myValidator.ControlValidated, AddressOf UpdateOKButtonStatus

		txtName.Enabled = Me.UserRec Is Nothing

		Dim useRec As New UserRecord
		If Me.UserRec IsNot Nothing Then
			_IsNewUser = False
			useRec = Me.UserRec
			myValidator.AddCustomRegEx(txtUserPIN, Nothing, sixDigitNullableRegex, True)
			tsActive.IsOn = Me.UserRec.Active
			' The toggle is on only when AdminLevel is exactly 1.
			tsAdminLevel.IsOn = Me.UserRec.AdminLevel = 1
		Else
			_IsNewUser = True
			myValidator.AddCustomRegEx(txtUserPIN, Nothing, sixDigitRegex, True)
		End If

		myValidator.AddCustomRegEx(txtName, useRec.UserName, nameValidationRegex, True)


	End Sub

	Private Function AdditionalValidation() As Boolean
		Dim userName As String = txtName.Text.Trim
		' Only a new user's name is checked against UserList, and the comparison is
		' case-sensitive, so "bob" does not clash with "Bob".
		If txtName.Enabled Then
			For Each user In UserList
				If userName = user.UserName Then
					MessageBox.Show($"User account ""{userName}"" already exists.  Please select a different name", "Invalid User Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If
			Next
		End If

		Return True
	End Function

	Private Sub SaveToRecord()
		If myValidator.AllControlsAreValid Then
			If UserRec Is Nothing Then
				UserRec = New UserRecord
			End If
			UserRec.UserName = txtName.Text.Trim
			' A blank PIN keeps the stored UserPin; otherwise only the keyed hash is stored, never
			' the typed text.
			If Not String.IsNullOrWhiteSpace(txtUserPIN.Text) Then
				Dim hashedPin As String = Security.EncryptStringHMACSHA256AsBase64(txtUserPIN.Text, "YOUR_PIN_HASH_KEY")
				UserRec.UserPin = hashedPin
			End If
			UserRec.AdminLevel = IIf(tsAdminLevel.IsOn, 1, 0)
			UserRec.Active = tsActive.IsOn
		End If
	End Sub

End Class
