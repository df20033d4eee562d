<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMaintainOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMaintainOrders))
        Me.txtSalesOrder = New DevExpress.XtraEditors.TextEdit()
        Me.btnFindSalesOrder = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblSalesOrder = New DevExpress.XtraEditors.LabelControl()
        Me.lblCustomerName = New DevExpress.XtraEditors.LabelControl()
        Me.lsvItems = New System.Windows.Forms.ListView()
        Me.colItemID = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colQtyOrd = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colQtyShipped = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.lblCustomerPO = New DevExpress.XtraEditors.LabelControl()
        Me.lblTransactionDate = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.btnResetOrder = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.txtSalesOrder.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'txtSalesOrder
        '
        Me.txtSalesOrder.Location = New System.Drawing.Point(102, 8)
        Me.txtSalesOrder.Name = "txtSalesOrder"
        Me.txtSalesOrder.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtSalesOrder.Properties.Appearance.Options.UseFont = true
        Me.txtSalesOrder.Size = New System.Drawing.Size(133, 28)
        Me.txtSalesOrder.TabIndex = 0
        '
        'btnFindSalesOrder
        '
        Me.btnFindSalesOrder.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnFindSalesOrder.Appearance.Options.UseFont = true
        Me.btnFindSalesOrder.Location = New System.Drawing.Point(241, 11)
        Me.btnFindSalesOrder.Name = "btnFindSalesOrder"
        Me.btnFindSalesOrder.Size = New System.Drawing.Size(75, 23)
        Me.btnFindSalesOrder.TabIndex = 1
        Me.btnFindSalesOrder.Text = "Find"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelControl1.Appearance.Options.UseFont = true
        Me.LabelControl1.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(84, 21)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "SalesOrder: "
        '
        'lblSalesOrder
        '
        Me.lblSalesOrder.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblSalesOrder.Appearance.Options.UseFont = true
        Me.lblSalesOrder.Location = New System.Drawing.Point(137, 60)
        Me.lblSalesOrder.Name = "lblSalesOrder"
        Me.lblSalesOrder.Size = New System.Drawing.Size(129, 21)
        Me.lblSalesOrder.TabIndex = 4
        Me.lblSalesOrder.Text = "LabelControl3"
        '
        'lblCustomerName
        '
        Me.lblCustomerName.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblCustomerName.Appearance.Options.UseFont = true
        Me.lblCustomerName.Location = New System.Drawing.Point(137, 114)
        Me.lblCustomerName.Name = "lblCustomerName"
        Me.lblCustomerName.Size = New System.Drawing.Size(107, 21)
        Me.lblCustomerName.TabIndex = 5
        Me.lblCustomerName.Text = "LabelControl6"
        '
        'lsvItems
        '
        Me.lsvItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lsvItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colItemID, Me.colDescription, Me.colQtyOrd, Me.colQtyShipped})
        Me.lsvItems.Location = New System.Drawing.Point(12, 180)
        Me.lsvItems.Name = "lsvItems"
        Me.lsvItems.Size = New System.Drawing.Size(647, 283)
        Me.lsvItems.TabIndex = 6
        Me.lsvItems.UseCompatibleStateImageBehavior = false
        Me.lsvItems.View = System.Windows.Forms.View.Details
        '
        'colItemID
        '
        Me.colItemID.Text = "ItemID"
        Me.colItemID.Width = 117
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 244
        '
        'colQtyOrd
        '
        Me.colQtyOrd.Text = "QtyOrd"
        Me.colQtyOrd.Width = 87
        '
        'colQtyShipped
        '
        Me.colQtyShipped.Text = "QtyShipped"
        Me.colQtyShipped.Width = 89
        '
        'lblCustomerPO
        '
        Me.lblCustomerPO.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblCustomerPO.Appearance.Options.UseFont = true
        Me.lblCustomerPO.Location = New System.Drawing.Point(137, 141)
        Me.lblCustomerPO.Name = "lblCustomerPO"
        Me.lblCustomerPO.Size = New System.Drawing.Size(86, 21)
        Me.lblCustomerPO.TabIndex = 7
        Me.lblCustomerPO.Text = "LabelControl1"
        '
        'lblTransactionDate
        '
        Me.lblTransactionDate.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblTransactionDate.Appearance.Options.UseFont = true
        Me.lblTransactionDate.Location = New System.Drawing.Point(137, 87)
        Me.lblTransactionDate.Name = "lblTransactionDate"
        Me.lblTransactionDate.Size = New System.Drawing.Size(97, 21)
        Me.lblTransactionDate.TabIndex = 8
        Me.lblTransactionDate.Text = "LabelControl2"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelControl2.Appearance.Options.UseFont = true
        Me.LabelControl2.Location = New System.Drawing.Point(12, 60)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(84, 21)
        Me.LabelControl2.TabIndex = 9
        Me.LabelControl2.Text = "SalesOrder: "
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelControl3.Appearance.Options.UseFont = true
        Me.LabelControl3.Location = New System.Drawing.Point(12, 87)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(119, 21)
        Me.LabelControl3.TabIndex = 10
        Me.LabelControl3.Text = "Transaction Date:"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelControl4.Appearance.Options.UseFont = true
        Me.LabelControl4.Location = New System.Drawing.Point(12, 114)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(117, 21)
        Me.LabelControl4.TabIndex = 11
        Me.LabelControl4.Text = "Customer Name: "
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelControl5.Appearance.Options.UseFont = true
        Me.LabelControl5.Location = New System.Drawing.Point(12, 141)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(96, 21)
        Me.LabelControl5.TabIndex = 12
        Me.LabelControl5.Text = "Customer PO:"
        '
        'btnResetOrder
        '
        Me.btnResetOrder.Appearance.BackColor = System.Drawing.Color.Red
        Me.btnResetOrder.Appearance.Font = New System.Drawing.Font("Tahoma", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnResetOrder.Appearance.Options.UseBackColor = true
        Me.btnResetOrder.Appearance.Options.UseFont = true
        Me.btnResetOrder.Location = New System.Drawing.Point(549, 141)
        Me.btnResetOrder.Name = "btnResetOrder"
        Me.btnResetOrder.Size = New System.Drawing.Size(110, 33)
        Me.btnResetOrder.TabIndex = 13
        Me.btnResetOrder.Text = "Reset"
        '
        'frmMaintainOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 469)
        Me.Controls.Add(Me.btnResetOrder)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.lblTransactionDate)
        Me.Controls.Add(Me.lblCustomerPO)
        Me.Controls.Add(Me.lsvItems)
        Me.Controls.Add(Me.lblCustomerName)
        Me.Controls.Add(Me.lblSalesOrder)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.btnFindSalesOrder)
        Me.Controls.Add(Me.txtSalesOrder)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "frmMaintainOrders"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Delete Order"
        CType(Me.txtSalesOrder.Properties,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents txtSalesOrder As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnFindSalesOrder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSalesOrder As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCustomerName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lsvItems As Windows.Forms.ListView
    Friend WithEvents colItemID As Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As Windows.Forms.ColumnHeader
    Friend WithEvents colQtyOrd As Windows.Forms.ColumnHeader
    Friend WithEvents colQtyShipped As Windows.Forms.ColumnHeader
    Friend WithEvents lblCustomerPO As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTransactionDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnResetOrder As DevExpress.XtraEditors.SimpleButton

End Class
