' Lets the user choose an order type and an order status in two combo boxes, loads the matching
' sales orders into a grid, and exports that grid to an Excel file. Refresh is enabled only once
' both boxes have a selection. Each refresh also builds a file-name stem from the two choices,
' which the export then uses. Changing either box clears the grid and disables export, so only a
' result that matches the current choices can be exported.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Public Class frmOpenSalesOrders

    Private strExportFileName As String = ""

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        btnRefresh.Enabled = ValidSearch()
        ' Export stays disabled until a refresh succeeds, because there is nothing in the grid
        ' before then.
        btnExportToExcel.Enabled = False
    End Sub

    '---------Event Handlers---------------
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Dim ordType As SageShipPriority
        Dim statusType As SalesOrderStatus
        Dim resp As SalesOrderListResponse = Nothing

        ' The name is rebuilt on every refresh. Concatenating onto Nothing acts like an empty
        ' string, so type index 1 with status index 2 gives "RepeatNightsCompletedOrders".
        strExportFileName = Nothing

        Select Case cboOrderType.SelectedIndex
            Case 0
                ordType = SageShipPriority.StandardOnly
                strExportFileName = "Normal"
            Case 1
                ordType = SageShipPriority.CustomOnly
                strExportFileName = "RepeatNights"
            Case 2
                strExportFileName = "AllBoth"
                ' The "All" entry is passed as SageShipPriority.ALL; the status "All" entry
                ' does the same with SalesOrderStatus.ALL.
                ordType = SageShipPriority.ALL
        End Select

        Select Case cboOrderStatus.SelectedIndex
            Case 0
                statusType = SalesOrderStatus.Open
                strExportFileName += "Allocated"
            Case 1
                statusType = SalesOrderStatus.BackOrdered
                strExportFileName += "OnHold"
            Case 2
                statusType = SalesOrderStatus.Closed
                strExportFileName += "Completed"
            Case 3
                statusType = SalesOrderStatus.ALL
                strExportFileName += "All"
        End Select

        strExportFileName += "Orders"

        resp = DBManager.GetOpenSalesOrders(ordType, statusType)

        ' On failure, export is disabled so the grid cannot be exported after an error. The error
        ' text is shown without any extra message box options.
        If Not resp.IsError Then
            GridControl1.DataSource = resp.SalesOrders
            gvwSalesOrders.BestFitColumns()
            btnExportToExcel.Enabled = True
        Else
            btnExportToExcel.Enabled = False
            RenleTro.Windows.Forms.BigMessageBox.Show(resp.ErrMsg,
                                             "Retrieval Problem",
                                             MessageBoxButtons.OK,
                                             MessageBoxIcon.Error,
                                             MessageBoxDefaultButton.Button1,
                                             CType(0, MessageBoxOptions))
        End If
    End Sub

    Private Sub cboOrderType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOrderType.SelectedIndexChanged
        btnRefresh.Enabled = ValidSearch()
        ' Clearing the grid keeps it from showing, or exporting, rows for the earlier choices.
        GridControl1.DataSource = Nothing
        btnExportToExcel.Enabled = False
    End Sub

    Private Sub cboOrderStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOrderStatus.SelectedIndexChanged
        btnRefresh.Enabled = ValidSearch()
        GridControl1.DataSource = Nothing
        btnExportToExcel.Enabled = False
    End Sub

    '-------Normal Functions------------
    Private Function ValidSearch() As Boolean
        Return cboOrderType.SelectedIndex > -1 AndAlso cboOrderStatus.SelectedIndex > -1
    End Function

    '------Button Handlers----------------
    Private Sub btnExportToExcel_Click(sender As Object, e As EventArgs) Handles btnExportToExcel.Click
        ' The date is put in front of the refresh's stem, for example
        ' "yyyy.MM.dd_NormalAllocatedOrders". The user can still change the name before saving.
        XtraSaveFileDialog1.FileName = String.Format("{0}_{1}", DateTime.Now.ToString("yyyy.MM.dd"), strExportFileName)
        If XtraSaveFileDialog1.ShowDialog() = DialogResult.OK Then
            GridControl1.ExportToXlsx(XtraSaveFileDialog1.FileName)
        End If
    End Sub
End Class
