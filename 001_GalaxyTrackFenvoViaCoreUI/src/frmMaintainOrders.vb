' Looks up a sales order by number, shows its header and line items, and lets the user remove the
' whole order. The validator created on load checks the order number box and enables the find
' button only while input is valid. Find pads the number, fetches the order, keeps it in
' _SageOrder and fills the form. Reset deletes that stored order.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Windows.Forms

Public Class frmMaintainOrders

    Private _RegexSalesOrder As String = "^[0-9]{1,10}"

    Private _CurrentUser As UserRecord
    Private _FormValidator As FormValidator
    Private _SageOrder As SageOrder

    Sub New(User As UserRecord)

        ' This call is required by the designer.
        InitializeComponent()
        ' The user is kept for the delete call, and the form starts blank so reset begins
        ' disabled.
        _CurrentUser = User
        PopulateForm(Nothing)


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The validator exists only after load, so the KeyUp and validation handlers rely on the
        ' form having loaded.
        _FormValidator = New FormValidator
        _FormValidator.AddCustomRegEx(txtSalesOrder, Nothing, _RegexSalesOrder, True)
        AddHandler _FormValidator.ControlValidated, AddressOf OnControlValidated

    End Sub

    Private Sub OnControlValidated(ctrl As Control, valid As Boolean)
        btnFindSalesOrder.Enabled = _FormValidator.AllControlsAreValid()

    End Sub

    Private Sub PopulateForm(SOData As SageOrder)
        lsvItems.Items.Clear()

        lblSalesOrder.Text = vbNullString
        lblTransactionDate.Text = vbNullString
        lblCustomerName.Text = vbNullString
        lblCustomerPO.Text = vbNullString

        ' Reset is disabled before the Nothing check, so it is enabled only while an order is
        ' shown, and _SageOrder is then set for the reset handler.
        btnResetOrder.Enabled = False

        If SOData Is Nothing Then Return

        lblSalesOrder.Text = SOData.SalesOrder.TranNo
        lblTransactionDate.Text = SOData.SalesOrder.TranDate.ToString("MM/dd/yyyy")
        lblCustomerName.Text = SOData.SalesOrder.CustName
        lblCustomerPO.Text = SOData.SalesOrder.CustPONo

        btnResetOrder.Enabled = True

        For Each itm In SOData.ItemList
            lsvItems.Items.Add(New ListViewItem(New String() {itm.ItemID, itm.Description, itm.QtyOrd, itm.QtyShip}))

        Next

    End Sub

    Private Sub btnFindSalesOrder_Click(sender As System.Object, e As EventArgs) Handles btnFindSalesOrder.Click
        ' Clearing first means a failed lookup leaves no old order shown and reset disabled.
        PopulateForm(Nothing)
        ' For example, "42" becomes "0000000042"; text of ten or more characters is unchanged.
        txtSalesOrder.Text = txtSalesOrder.Text.PadLeft(10, "0")
        Dim Response As SalesOrderResponse = Nothing
        Response = DBManager.GetSalesOrder(txtSalesOrder.Text)
        If Not Response.IsError Then
            _SageOrder = Response.SageSalesOrder
            PopulateForm(Response.SageSalesOrder)

        Else
            BigMessageBox.Show(Response.ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)


        End If
    End Sub

    Private Sub txtSalesOrder_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSalesOrder.KeyUp
        ' Enter runs the same lookup as the button, but only when the box is valid.
        If e.KeyCode = Keys.Enter AndAlso _FormValidator.IsControlValid(txtSalesOrder) Then
            btnFindSalesOrder.PerformClick()
        End If
    End Sub

    Private Sub btnResetOrder_Click(sender As Object, e As EventArgs) Handles btnResetOrder.Click
        ' Deletion uses the key and number of the order last loaded.
        If DBManager.DeleteSalesOrder(_SageOrder.SalesOrder.SOKey, _SageOrder.SalesOrder.Formatted_SalesOrderNo, _CurrentUser) Then

            BigMessageBox.Show("Sales Order " & _SageOrder.SalesOrder.Formatted_SalesOrderNo & " has been completely removed.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, 0)

            PopulateForm(Nothing)

        Else
            BigMessageBox.Show("Sales Order not able to be deleted: " & _SageOrder.SalesOrder.TranNo, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)

        End If
    End Sub
End Class
