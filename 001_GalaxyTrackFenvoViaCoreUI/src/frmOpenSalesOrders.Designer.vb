<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOpenSalesOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpenSalesOrders))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.gvwSalesOrders = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colShipByDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShipMethodId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFormatted_SalesOrderNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCustName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCustPONo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalLines = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cboOrderType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboOrderStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.btnExportToExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraSaveFileDialog1 = New DevExpress.XtraEditors.XtraSaveFileDialog(Me.components)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvwSalesOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOrderType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOrderStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridControl1.DataSource = GetType(Object)
        Me.GridControl1.Location = New System.Drawing.Point(0, 75)
        Me.GridControl1.MainView = Me.gvwSalesOrders
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(837, 432)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvwSalesOrders})
        '
        'gvwSalesOrders
        '
        Me.gvwSalesOrders.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colShipByDate, Me.colShipMethodId, Me.colFormatted_SalesOrderNo, Me.colCustName, Me.colCustPONo, Me.colTotalLines, Me.colTotalQty})
        Me.gvwSalesOrders.GridControl = Me.GridControl1
        Me.gvwSalesOrders.Name = "gvwSalesOrders"
        Me.gvwSalesOrders.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvwSalesOrders.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvwSalesOrders.OptionsBehavior.Editable = False
        '
        'colShipByDate
        '
        Me.colShipByDate.FieldName = "ShipByDate"
        Me.colShipByDate.Name = "colShipByDate"
        Me.colShipByDate.Visible = True
        Me.colShipByDate.VisibleIndex = 0
        '
        'colShipMethodId
        '
        Me.colShipMethodId.FieldName = "ShipMethodId"
        Me.colShipMethodId.Name = "colShipMethodId"
        Me.colShipMethodId.Visible = True
        Me.colShipMethodId.VisibleIndex = 1
        '
        'colFormatted_SalesOrderNo
        '
        Me.colFormatted_SalesOrderNo.Caption = "Order No"
        Me.colFormatted_SalesOrderNo.FieldName = "Formatted_SalesOrderNo"
        Me.colFormatted_SalesOrderNo.Name = "colFormatted_SalesOrderNo"
        Me.colFormatted_SalesOrderNo.Visible = True
        Me.colFormatted_SalesOrderNo.VisibleIndex = 2
        '
        'colCustName
        '
        Me.colCustName.FieldName = "CustName"
        Me.colCustName.Name = "colCustName"
        Me.colCustName.Visible = True
        Me.colCustName.VisibleIndex = 3
        '
        'colCustPONo
        '
        Me.colCustPONo.FieldName = "CustPONo"
        Me.colCustPONo.Name = "colCustPONo"
        Me.colCustPONo.Visible = True
        Me.colCustPONo.VisibleIndex = 4
        '
        'colTotalLines
        '
        Me.colTotalLines.FieldName = "TotalLines"
        Me.colTotalLines.Name = "colTotalLines"
        Me.colTotalLines.Visible = True
        Me.colTotalLines.VisibleIndex = 5
        '
        'colTotalQty
        '
        Me.colTotalQty.FieldName = "TotalQty"
        Me.colTotalQty.Name = "colTotalQty"
        Me.colTotalQty.Visible = True
        Me.colTotalQty.VisibleIndex = 6
        '
        'cboOrderType
        '
        Me.cboOrderType.Location = New System.Drawing.Point(12, 31)
        Me.cboOrderType.Name = "cboOrderType"
        Me.cboOrderType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOrderType.Properties.Items.AddRange(New Object() {"Normal", "Repeat Nights", "All"})
        Me.cboOrderType.Size = New System.Drawing.Size(139, 20)
        Me.cboOrderType.TabIndex = 1
        '
        'cboOrderStatus
        '
        Me.cboOrderStatus.Location = New System.Drawing.Point(202, 31)
        Me.cboOrderStatus.Name = "cboOrderStatus"
        Me.cboOrderStatus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOrderStatus.Properties.Items.AddRange(New Object() {"Allocated", "On Hold", "Completed", "All"})
        Me.cboOrderStatus.Size = New System.Drawing.Size(139, 20)
        Me.cboOrderStatus.TabIndex = 2
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("btnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRefresh.Location = New System.Drawing.Point(420, 12)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(131, 39)
        Me.btnRefresh.TabIndex = 3
        Me.btnRefresh.Text = "Load Orders"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl1.TabIndex = 4
        Me.LabelControl1.Text = "Order Type"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(202, 12)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "Order Status"
        '
        'btnExportToExcel
        '
        Me.btnExportToExcel.ImageOptions.Image = CType(resources.GetObject("btnExportToExcel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnExportToExcel.Location = New System.Drawing.Point(694, 12)
        Me.btnExportToExcel.Name = "btnExportToExcel"
        Me.btnExportToExcel.Size = New System.Drawing.Size(131, 39)
        Me.btnExportToExcel.TabIndex = 6
        Me.btnExportToExcel.Text = "Export To Excel"
        '
        'XtraSaveFileDialog1
        '
        Me.XtraSaveFileDialog1.DefaultExt = "xlsx"
        Me.XtraSaveFileDialog1.FileName = "OpenSalesOrders"
        Me.XtraSaveFileDialog1.Filter = "Excel Documents (*.xlsx)|*.xlsx"
        Me.XtraSaveFileDialog1.Title = "Save Excel Document"
        '
        'frmOpenSalesOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(837, 507)
        Me.Controls.Add(Me.btnExportToExcel)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.cboOrderStatus)
        Me.Controls.Add(Me.cboOrderType)
        Me.Controls.Add(Me.GridControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(853, 545)
        Me.Name = "frmOpenSalesOrders"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmOpenSalesOrders"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvwSalesOrders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOrderType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOrderStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvwSalesOrders As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cboOrderType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboOrderStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colShipByDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colShipMethodId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFormatted_SalesOrderNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCustName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCustPONo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTotalLines As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTotalQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnExportToExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraSaveFileDialog1 As DevExpress.XtraEditors.XtraSaveFileDialog
End Class
