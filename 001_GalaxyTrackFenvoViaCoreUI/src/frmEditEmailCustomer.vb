' A dialog that adds or edits one customer's email settings record. The constructor takes an
' existing record, or Nothing for a new one, plus the customer IDs already in use. OnLoad picks
' add or edit mode, and LoadServerData registers validation rules on each input control along with
' the record's current values. OK runs the validator and then the duplicate ID check, and copies
' the control values back into CustomerEmailRec, which the caller reads after a DialogResult of
' OK.
Imports DevExpress.XtraEditors
Imports RenleTro
Imports RenleTro.Windows.Forms
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class frmEditEmailCustomer

    Private mstrEmailListRegEx As String = "^[0-9a-zA-Z]([-._]?\w+)*@\w+([-.]?\w+)*(\.\w{2,3})+(\;[0-9a-zA-Z]([-._]?\w+)*@\w+([-.]?\w+)*(\.\w{2,3})+)*$"
    ''' <summary>
    ''' The same pattern as the main list; it is also used for the reply-to address.
    ''' </summary>
    Private mstrCCEmailListRegEx As String = "^[0-9a-zA-Z]([-._]?\w+)*@\w+([-.]?\w+)*(\.\w{2,3})+(\;[0-9a-zA-Z]([-._]?\w+)*@\w+([-.]?\w+)*(\.\w{2,3})+)*$"
    ''' <summary>
    ''' IDs already taken, checked only when adding so a new record cannot reuse one.
    ''' </summary>
    Private ReadOnly mlstCustID As List(Of String)
    Private mfvForm As FormValidator
    Private mfvNew As FormValidator
    Private mblnNewRecord As Boolean = False
    Private mcerCustomerData As CustomerEmailRecord

    Public Property CustomerEmailRec() As CustomerEmailRecord
        Get
            Return mcerCustomerData
        End Get
        Set(value As CustomerEmailRecord)
            mcerCustomerData = value
        End Set
    End Property

    Public Sub New(CustEmailRec As CustomerEmailRecord, ExistingCustID As List(Of String))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.CustomerEmailRec = CustEmailRec
        ' Each row must be a SageCustomer, because EditValueChanged casts the selected row to that
        ' type to fill in the name.
        lueCustomerID.Properties.DataSource = DBManager.GetActiveSageCustomerList
        lueCustomerID.Properties.DisplayMember = "CustID"
        ' save the list of customer IDs
        mlstCustID = ExistingCustID

    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        mblnNewRecord = (Me.CustomerEmailRec Is Nothing)
        Me.Text = If(mblnNewRecord, "Add", "Edit") & " Email Customer Record"
        Call LoadServerData()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' AndAlso runs the duplicate check, and its message box, only once every registered
        ' control is valid.
        If (mfvForm.AllControlsAreValid AndAlso CheckDuplicateCustomerId()) Then
            Call SaveServerData()
            ' Only this path returns OK; Cancel closes without saving back into the record.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub mfvForm_ControlValidated(ctrl As Control, AllControlsValid As Boolean)
        ' Keeps OK enabled only while every registered control passes.
        btnOK.Enabled = AllControlsValid
    End Sub

    Private Sub LoadServerData()
        mfvForm = New FormValidator
        AddHandler mfvForm.ControlValidated, AddressOf mfvForm_ControlValidated
        ' setup the validation for existing entries in the form
        lueCustomerID.Enabled = (Me.CustomerEmailRec Is Nothing)

        ' In add mode this blank record supplies an empty starting customer ID, while the other
        ' fields start from the configuration defaults set below.
        Dim crNewRecord As New CustomerEmailRecord
        If Me.CustomerEmailRec IsNot Nothing Then
            mblnNewRecord = False
            crNewRecord = Me.CustomerEmailRec
        Else
            Me.CustomerEmailRec = New CustomerEmailRecord
            'Set the defaults from the config - some may be overridden
            Me.CustomerEmailRec.ReplyToEmailAddress = App.Configuration.EmailReplyToEmailAddress
            Me.CustomerEmailRec.Subject = App.Configuration.EmailSubject
            Me.CustomerEmailRec.TextBody = App.Configuration.EmailTextBody
            mblnNewRecord = True
        End If
        mfvForm.AddNotBlank(lueCustomerID, crNewRecord.CustID)
        mfvForm.AddCustomRegEx(txtEmailAddresses, Me.CustomerEmailRec.EmailAddresses, mstrEmailListRegEx, False)
        mfvForm.AddCustomRegEx(txtCCEmailAddresses, Me.CustomerEmailRec.CCEmailAddresses, mstrCCEmailListRegEx, False)
        mfvForm.AddCustomRegEx(txtReplyToEmaiLAddress, Me.CustomerEmailRec.ReplyToEmailAddress, mstrCCEmailListRegEx, False)
        mfvForm.AddNotBlank(txtSubject, Me.CustomerEmailRec.Subject)
        mfvForm.AddNotBlank(txtTextBody, Me.CustomerEmailRec.TextBody)

    End Sub

    Private Function CheckDuplicateCustomerId() As Boolean
        Dim strCustomerId As String = Me.lueCustomerID.Text.Trim
        ' If existing, then can not create a duplicate
        If Me.lueCustomerID.Enabled = True Then
            'see if there
            For Each cust As String In Me.mlstCustID
                If strCustomerId = cust Then
                    MessageBox.Show(String.Format("The Customer ID ""{0}"" already exists, please enter a new Customer ID.", strCustomerId), "Duplicate", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    Private Sub SaveServerData()

        If Not (mfvForm.AllControlsAreValid) Then
            Exit Sub
        End If

        If Me.CustomerEmailRec Is Nothing Then
            Me.CustomerEmailRec = New CustomerEmailRecord
        End If

        ' In edit mode this writes into the object the caller passed in, so the caller sees the
        ' changes through its own reference as well as through CustomerEmailRec.
        Me.CustomerEmailRec.CustID = lueCustomerID.Text.Trim
        Me.CustomerEmailRec.CustName = txtCustomerName.Text
        Me.CustomerEmailRec.EmailAddresses = txtEmailAddresses.Text
        Me.CustomerEmailRec.CCEmailAddresses = txtCCEmailAddresses.Text
        Me.CustomerEmailRec.ReplyToEmailAddress = txtReplyToEmaiLAddress.Text
        Me.CustomerEmailRec.Subject = txtSubject.Text
        Me.CustomerEmailRec.TextBody = txtTextBody.Text

    End Sub

    Private Sub lueCustomerID_EditValueChanged(sender As Object, e As EventArgs) Handles lueCustomerID.EditValueChanged
        ' The lookup's data source rows must be SageCustomer objects for this cast. With no row
        ' chosen, the name is blanked.
        Me.txtCustomerName.Text = CType(lueCustomerID.GetSelectedDataRow, SageCustomer)?.CustName
    End Sub
End Class
