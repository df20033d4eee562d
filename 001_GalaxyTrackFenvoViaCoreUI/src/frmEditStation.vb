' Provides a dialog for adding or editing a station: the constructor takes the station being
' edited (Nothing means add) and the list of existing stations. On load it sets the caption and
' registers validators seeded with the current values, and the validator's per-control callback
' turns the OK button on or off. OK runs every validator plus a duplicate name and IP check
' against the list, then builds a new StationMaster from the fields and exposes it through
' StnConfig with DialogResult OK.
Option Explicit On
Option Strict On

Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports RenleTro.Windows.Forms.FormValidator
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class frmEditStation

    ' Fields
    Private Const SINGLE_TOKEN_REGEX As String = "^[A-Za-z][A-Za-z0-9_-]{0,17}$"
    Private Const DATA_BYTES_300_BASE64_REGEX As String = "^[A-Za-z0-9/+]{1,100}$"
    ''' <summary>
    ''' License key text must be 1 to 1250 characters drawn from the base64 alphabet, padding
    ''' included.
    ''' </summary>
    Private Const DATA_BYTES_1000_BASE64_REGEX As String = "^[A-Za-z0-9+/=]{1,1250}$"
    ''' <summary>
    ''' Nothing while adding; after a successful OK it holds a new object built from the form, so
    ''' callers must read the result back from StnConfig.
    ''' </summary>
    Private _stnConfig As StationMaster
    ''' <summary>
    ''' Read only by CheckForExistingName for the duplicate checks.
    ''' </summary>
    Private ReadOnly _stationList As List(Of StationMaster)
    Private _validator As FormValidator
    Private _validatorIPAddress As RenleTro.Windows.Forms.FormValidator

    ' Properties
    Public Property StnConfig As StationMaster
        Get
            Return Me._stnConfig
        End Get
        Set(value As StationMaster)
            Me._stnConfig = value
        End Set
    End Property

    ' Methods
    Public Sub New(ByVal StnConfig As StationMaster, ByVal StnList As List(Of StationMaster))
        InitializeComponent()
        Me._stnConfig = StnConfig
        Me._stationList = StnList
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.Text = If(_stnConfig Is Nothing, "Add", "Edit") & " a Station"

        InitUIValidations()
    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' CheckForExistingName can show a message box and return False, which leaves the dialog
        ' open with nothing saved.
        If _validator.AllControlsAreValid() AndAlso CheckForExistingName() Then
            GetFormData()
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub PersAddChangesEnabledChangedValidationHandler(ctrls As Control, enabled As Boolean)
        ' The OK button follows the validity that the validator reports through its
        ' ControlValidated event.
        btnOK.Enabled = enabled
    End Sub


    ' Methods
    Private Sub InitUIValidations()
        Me._validator = New FormValidator

        AddHandler Me._validator.ControlValidated, New FormValidator.ControlValidatedDelegate(AddressOf PersAddChangesEnabledChangedValidationHandler)

        ' The name is fixed when editing; CheckForExistingName reads this Enabled state to decide
        ' whether to look for duplicate names.
        txtName.Enabled = (Me._stnConfig Is Nothing)

        Dim config As StationMaster

        ' A blank StationMaster supplies the starting values when adding, so the validators never
        ' receive a null configuration.
        config = New StationMaster

        If Not Me._stnConfig Is Nothing Then
            config = Me._stnConfig
        End If

        Me._validator.AddCustomRegEx(txtName, config.Name, SINGLE_TOKEN_REGEX, True)
        Me._validator.AddCustomRegEx(txtDescription, config.Description, "^.*$", True)
        Me._validator.AddIPAddress(txtIPAddress, config.IPAddress)

        Me._validator.AddCustom(rtxActivationKey, config.ActivationKey, AddressOf ValidateActivationKey, True)
        Me._validator.AddCustomRegEx(rtxLicenseKey, config.LicenseKey, DATA_BYTES_1000_BASE64_REGEX, True)
    End Sub
    Protected Function ValidateActivationKey(ByVal Ctrl As System.Windows.Forms.Control) As Boolean
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        Else
            Dim activateKey As String
            activateKey = Ctrl.Text.Trim

            ' first try the original activation key.
            If Not String.IsNullOrEmpty(GetAppKeyFromActivationKey(activateKey)) Then
                Return True
            End If

            ' or try with a '=' appended:
            If Not String.IsNullOrEmpty(GetAppKeyFromActivationKey(activateKey & "=")) Then
                Return True
            End If

            Return False
        End If
    End Function
    ''' <summary>
    ''' Base64-decodes the key, reads it as UTF-8 and splits on '|'. One or two parts return the
    ''' first part, so "A|B" gives "A". Three or more parts return Nothing. A decode failure is
    ''' logged and also returns Nothing.
    ''' </summary>
    Private Function GetAppKeyFromActivationKey(ByVal actKey As String) As String
        Dim retVal As String
        retVal = Nothing

        Try
            Dim data() As Byte = Convert.FromBase64String(actKey)
            Dim splitValues As String() = System.Text.Encoding.UTF8.GetString(data).Split(New Char() {"|"c})
            If splitValues.Count <= 2 Then
                ' an activation key is made up of Application | Token Signature. The original version was just the products app name. Now it is [AppName]|[TimeStamp | Hex(TokenSignature(Encrypt([AppName]|[TimeStamp]),TokenAppKey))]
                ' so, checking for splitvalues > 2 is the current best way to determine if we are dealing with a PP 4.0 token or not.
                retVal = splitValues(0)
            Else
                retVal = Nothing
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error extracting app name from activation key [ {0} ] : {1}", actKey, ex.Message)

        End Try

        Return retVal
    End Function

    Private Function CheckForExistingName() As Boolean
        Dim name As String = Me.txtName.Text.Trim

        Dim ipAddress As String

        If txtName.Enabled Then

            For Each stn As StationMaster In _stationList
                ' An ordinal, case-sensitive match on the trimmed name.
                If name = stn.Name Then
                    MessageBox.Show(String.Format("A Station already exists with the name '{0}'.", name), "Add a Station", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next
        End If

        ipAddress = Me.txtIPAddress.Text.Trim

        If ipAddress <> "0.0.0.0" Then

            For Each stn As StationMaster In _stationList
                ' Skipping entries with the same name keeps a station being edited from
                ' conflicting with its own record.
                If name <> stn.Name AndAlso ipAddress = stn.IPAddress Then
                    MessageBox.Show(String.Format("The IP Address '{0}' Is already In use by the Station '{1}'.", ipAddress, stn.Name), "Add a Station", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    Private Sub GetFormData()
        If Me._validator.AllControlsAreValid Then
            ' A fresh object is built and the passed-in one is left unchanged; every field is
            ' trimmed except LicenseKey.
            Me._stnConfig = New StationMaster

            Me._stnConfig.Name = Me.txtName.Text.Trim
            Me._stnConfig.Description = Me.txtDescription.Text.Trim
            Me._stnConfig.IPAddress = Me.txtIPAddress.Text.Trim
            Me._stnConfig.ActivationKey = Me.rtxActivationKey.Text.Trim
            Me._stnConfig.LicenseKey = Me.rtxLicenseKey.Text

        End If
    End Sub

End Class
