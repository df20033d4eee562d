' Lists customer email records in a DevExpress grid and lets the user add, edit or delete them.
' Double-click, the Enter, Insert and Delete keys, the bar items and the context menu all route
' into EditCustomer, NewCustomer or DeleteCustomer. Each of these opens a dialog or a confirmation
' and writes through DBManager. Only when that write succeeds does it call FillListView, which
' re-reads every record from the database, rebinds the grid and refreshes the count and button
' states.
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class frmEditEmailCustomers
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The grid is filled only after the base Load handling has run. Later reloads happen only
        ' after a successful write or on Refresh.
        MyBase.OnLoad(e)
        FillListView()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
    End Sub

#Region "Main Grid for Locations"


    Private Sub gridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridView.DoubleClick
        Dim retVal As Boolean = EditCustomer()
    End Sub

    Private Sub lvwPermissions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridControl.KeyDown
        ' Enter opens the editor and suppresses the key press so the grid does not process Enter
        ' as well. Insert adds a record and Delete removes the focused record.
        Select Case e.KeyCode
            Case Keys.Enter
                Dim retVal As Boolean = EditCustomer()
                e.SuppressKeyPress = True
            Case Keys.Insert
                Dim retVal As Boolean = NewCustomer()
            Case Keys.Delete
                Dim retVal As Boolean = DeleteCustomer()
        End Select

    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim retVal As Boolean = EditCustomer()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim retVal As Boolean = NewCustomer()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim retVal As Boolean = DeleteCustomer()
    End Sub

    Private Sub bbiEdit_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiEdit.ItemClick
        Dim retVal As Boolean = EditCustomer()
    End Sub

    Private Sub bbiNew_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiNew.ItemClick
        Dim retVal As Boolean = NewCustomer()
    End Sub

    Private Sub bbiDelete_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiDelete.ItemClick
        Dim retVal As Boolean = DeleteCustomer()
    End Sub

    Private Sub bbiRefresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiRefresh.ItemClick
        FillListView()
    End Sub


    Private Sub EditUserToolStripMenuItem_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuStationGrid.Opening
        ' These states are recomputed each time the menu opens. Delete reflects the row focused
        ' right now, but Edit copies the bar Edit button, whose state was last set by SetButtons
        ' at the previous reload. The cmiEnabled item is always hidden.
        Dim IsSelected As Boolean = (gridView.GetFocusedRow IsNot Nothing)
        cmiEdit.Enabled = bbiEdit.Enabled
        cmiNew.Enabled = True
        cmiDelete.Enabled = IsSelected
        cmiEnabled.Enabled = IsSelected
        cmiEnabled.Visible = False
    End Sub

    Private Sub cmiEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiEdit.Click
        Dim retVal As Boolean = EditCustomer()
    End Sub

    Private Sub cmiNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiNew.Click
        Dim retVal As Boolean = NewCustomer()
    End Sub

    Private Sub cmiDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiDelete.Click
        Dim retVal As Boolean = DeleteCustomer()
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub FillListView()
        ' Each reload replaces the grid's data source with a new list from the database, so record
        ' objects from the previous list are no longer shown. With 12 records, the caption reads
        ' "Records Count: 12".
        Dim customerEmails As List(Of CustomerEmailRecord) = DBManager.GetAllCustomerEmail()

        gridControl.DataSource = customerEmails
        bsiRecordsCount.Caption = "Records Count: " & customerEmails.Count

        SetButtons()
    End Sub

    Private Function CreateListItem(ByVal rec As UserRecord) As ListViewItem
        Return New ListViewItem(New String() {rec.UserName, _
                                           IIf(rec.AdminLevel, "Administrator", "Normal User"), _
                                           IIf(rec.Active, "Yes", "No")}) With {.Tag = rec}
    End Function

    Private Sub SetButtons()
        ' Edit and Delete need a focused row, while New is always available.
        Dim IsSelected As Boolean = (gridView.GetFocusedRow IsNot Nothing)
        bbiEdit.Enabled = IsSelected
        bbiNew.Enabled = True
        bbiDelete.Enabled = IsSelected
    End Sub


    Private Function EditCustomer() As Boolean
        ' The function returns True only when a selected row exists, its handle is not negative,
        ' the dialog returns OK and the database update succeeds. The record passed to the dialog
        ' is the focused row, not necessarily the first selected one.
        Dim selRows As Integer() = gridView.GetSelectedRows()
        If selRows Is Nothing OrElse selRows.Length = 0 Then Return False
        Dim selRow As Integer = selRows(0)

        If selRow < 0 Then Return False

        gridView.GetRow(selRow)
        Dim customerEmailRec As CustomerEmailRecord = TryCast(gridView.GetFocusedRow, CustomerEmailRecord)
        If customerEmailRec Is Nothing Then Return False

        Dim retVal As Boolean = False
        ' The dialog gets the existing record and Nothing for the ID list. On OK, its
        ' CustomerEmailRec property is what gets saved.
        Using pDlg As New frmEditEmailCustomer(customerEmailRec, Nothing)

            If pDlg.ShowDialog = DialogResult.OK Then
                If DBManager.UpdateCustomerEmail(pDlg.CustomerEmailRec) Then
                    FillListView()
                    SetButtons()
                    retVal = True
                End If
            End If
        End Using
        Return retVal
    End Function

    Private Function NewCustomer() As Boolean
        Dim retVal As Boolean = False
        ' Every existing CustID is gathered from a fresh database read, not from the grid, and is
        ' handed to the dialog along with no record.
        Dim allCustomerEmails As List(Of CustomerEmailRecord) = DBManager.GetAllCustomerEmail()
        Dim custIdCollection As New List(Of String)
        For Each email In allCustomerEmails
            custIdCollection.Add(email.CustID)
        Next
        Using pDlg As New frmEditEmailCustomer(Nothing, custIdCollection)

            ' The property is cleared before the dialog is shown, so it starts without a record.
            pDlg.CustomerEmailRec = Nothing
            If pDlg.ShowDialog = DialogResult.OK Then
                If DBManager.AddCustomerEmail(pDlg.CustomerEmailRec) Then
                    FillListView()
                    SetButtons()
                    retVal = True
                End If
            End If
        End Using
        Return retVal
    End Function

    Private Function DeleteCustomer() As Boolean
        Dim retVal As Boolean = False
        ' Answering No returns False without touching the database. A failed delete also returns
        ' False and leaves the grid as it was.
        Dim customerEmailRec As CustomerEmailRecord = TryCast(gridView.GetFocusedRow, CustomerEmailRecord)
        If customerEmailRec Is Nothing Then Return False

        ' For CustID "C01" and CustName "Name", the prompt reads "Do you want to delete C01 -
        ' Name".
        If MessageBox.Show(String.Format("Do you want to delete {0} - {1}", customerEmailRec.CustID, customerEmailRec.CustName), "Delete Customer?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            If Not DBManager.DeleteCustomerEmail(customerEmailRec) Then Return False

            FillListView()
            SetButtons()
            retVal = True
        End If
        Return retVal
    End Function

#End Region

End Class
