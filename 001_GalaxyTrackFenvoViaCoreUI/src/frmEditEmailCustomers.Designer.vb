<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEmailCustomers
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEmailCustomers))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuStationGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmiEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiEnabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiMoveUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiMoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ribbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.bbiPrintPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiNew = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiDelete = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRefresh = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiRecordsCount = New DevExpress.XtraBars.BarStaticItem()
        Me.ribbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.ribbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonStatusBar1 = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.gridControl = New DevExpress.XtraGrid.GridControl()
        Me.gridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdColCustomerID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColCustName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColEmailAddresses = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColCCEmailAddresses = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColReplyToEmail = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColSubject = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.grdColTextBody = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.mnuStationGrid.SuspendLayout()
        CType(Me.ribbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuStationGrid
        '
        Me.mnuStationGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiEdit, Me.cmiNew, Me.cmiDelete, Me.ToolStripSeparator1, Me.cmiEnabled, Me.ToolStripSeparator2, Me.cmiMoveUp, Me.cmiMoveDown})
        Me.mnuStationGrid.Name = "mnuStationGrid"
        Me.mnuStationGrid.ShowCheckMargin = True
        Me.mnuStationGrid.ShowImageMargin = False
        Me.mnuStationGrid.Size = New System.Drawing.Size(139, 148)
        '
        'cmiEdit
        '
        Me.cmiEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmiEdit.Name = "cmiEdit"
        Me.cmiEdit.Size = New System.Drawing.Size(138, 22)
        Me.cmiEdit.Text = "&Edit..."
        '
        'cmiNew
        '
        Me.cmiNew.Name = "cmiNew"
        Me.cmiNew.Size = New System.Drawing.Size(138, 22)
        Me.cmiNew.Text = "Create New ..."
        '
        'cmiDelete
        '
        Me.cmiDelete.Name = "cmiDelete"
        Me.cmiDelete.Size = New System.Drawing.Size(138, 22)
        Me.cmiDelete.Text = "&Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(135, 6)
        Me.ToolStripSeparator1.Visible = False
        '
        'cmiEnabled
        '
        Me.cmiEnabled.Checked = True
        Me.cmiEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmiEnabled.Name = "cmiEnabled"
        Me.cmiEnabled.Size = New System.Drawing.Size(138, 22)
        Me.cmiEnabled.Text = "&Enabled"
        Me.cmiEnabled.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(135, 6)
        Me.ToolStripSeparator2.Visible = False
        '
        'cmiMoveUp
        '
        Me.cmiMoveUp.Name = "cmiMoveUp"
        Me.cmiMoveUp.Size = New System.Drawing.Size(138, 22)
        Me.cmiMoveUp.Text = "Move Up"
        Me.cmiMoveUp.Visible = False
        '
        'cmiMoveDown
        '
        Me.cmiMoveDown.Name = "cmiMoveDown"
        Me.cmiMoveDown.Size = New System.Drawing.Size(138, 22)
        Me.cmiMoveDown.Text = "Move Down"
        Me.cmiMoveDown.Visible = False
        '
        'ribbonControl
        '
        Me.ribbonControl.ExpandCollapseItem.Id = 0
        Me.ribbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonControl.ExpandCollapseItem, Me.ribbonControl.SearchEditItem, Me.bbiPrintPreview, Me.bbiNew, Me.bbiEdit, Me.bbiDelete, Me.bbiRefresh, Me.bsiRecordsCount})
        Me.ribbonControl.Location = New System.Drawing.Point(0, 0)
        Me.ribbonControl.MaxItemId = 22
        Me.ribbonControl.Name = "ribbonControl"
        Me.ribbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.ribbonPage1})
        Me.ribbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2013
        Me.ribbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonControl.Size = New System.Drawing.Size(883, 116)
        Me.ribbonControl.StatusBar = Me.RibbonStatusBar1
        Me.ribbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'bbiPrintPreview
        '
        Me.bbiPrintPreview.Caption = "Print/Preview"
        Me.bbiPrintPreview.Id = 14
        Me.bbiPrintPreview.ImageOptions.ImageUri.Uri = "Preview"
        Me.bbiPrintPreview.Name = "bbiPrintPreview"
        '
        'bbiNew
        '
        Me.bbiNew.Caption = "New"
        Me.bbiNew.Id = 16
        Me.bbiNew.ImageOptions.ImageUri.Uri = "New"
        Me.bbiNew.Name = "bbiNew"
        '
        'bbiEdit
        '
        Me.bbiEdit.Caption = "Edit"
        Me.bbiEdit.Id = 17
        Me.bbiEdit.ImageOptions.ImageUri.Uri = "Edit"
        Me.bbiEdit.Name = "bbiEdit"
        '
        'bbiDelete
        '
        Me.bbiDelete.Caption = "Delete"
        Me.bbiDelete.Id = 18
        Me.bbiDelete.ImageOptions.ImageUri.Uri = "Delete"
        Me.bbiDelete.Name = "bbiDelete"
        '
        'bbiRefresh
        '
        Me.bbiRefresh.Caption = "Refresh"
        Me.bbiRefresh.Id = 19
        Me.bbiRefresh.ImageOptions.ImageUri.Uri = "Refresh"
        Me.bbiRefresh.Name = "bbiRefresh"
        '
        'bsiRecordsCount
        '
        Me.bsiRecordsCount.Caption = "Records Count: "
        Me.bsiRecordsCount.Id = 21
        Me.bsiRecordsCount.Name = "bsiRecordsCount"
        '
        'ribbonPage1
        '
        Me.ribbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ribbonPageGroup1, Me.ribbonPageGroup2})
        Me.ribbonPage1.MergeOrder = 0
        Me.ribbonPage1.Name = "ribbonPage1"
        Me.ribbonPage1.Text = "Email Customers"
        '
        'ribbonPageGroup1
        '
        Me.ribbonPageGroup1.AllowTextClipping = False
        Me.ribbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonPageGroup1.ItemLinks.Add(Me.bbiNew)
        Me.ribbonPageGroup1.ItemLinks.Add(Me.bbiEdit)
        Me.ribbonPageGroup1.ItemLinks.Add(Me.bbiDelete)
        Me.ribbonPageGroup1.ItemLinks.Add(Me.bbiRefresh)
        Me.ribbonPageGroup1.Name = "ribbonPageGroup1"
        Me.ribbonPageGroup1.Text = "Edit Information"
        '
        'ribbonPageGroup2
        '
        Me.ribbonPageGroup2.AllowTextClipping = False
        Me.ribbonPageGroup2.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonPageGroup2.ItemLinks.Add(Me.bbiPrintPreview)
        Me.ribbonPageGroup2.Name = "ribbonPageGroup2"
        Me.ribbonPageGroup2.Text = "Print Information"
        '
        'RibbonStatusBar1
        '
        Me.RibbonStatusBar1.ItemLinks.Add(Me.bsiRecordsCount)
        Me.RibbonStatusBar1.Location = New System.Drawing.Point(0, 471)
        Me.RibbonStatusBar1.Name = "RibbonStatusBar1"
        Me.RibbonStatusBar1.Ribbon = Me.ribbonControl
        Me.RibbonStatusBar1.Size = New System.Drawing.Size(883, 27)
        '
        'gridControl
        '
        Me.gridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridControl.Location = New System.Drawing.Point(0, 116)
        Me.gridControl.MainView = Me.gridView
        Me.gridControl.MenuManager = Me.ribbonControl
        Me.gridControl.Name = "gridControl"
        Me.gridControl.Size = New System.Drawing.Size(883, 382)
        Me.gridControl.TabIndex = 29
        Me.gridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gridView})
        '
        'gridView
        '
        Me.gridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.grdColCustomerID, Me.grdColCustName, Me.grdColEmailAddresses, Me.grdColCCEmailAddresses, Me.grdColReplyToEmail, Me.grdColSubject, Me.grdColTextBody})
        Me.gridView.GridControl = Me.gridControl
        Me.gridView.Name = "gridView"
        Me.gridView.OptionsBehavior.Editable = False
        Me.gridView.OptionsBehavior.ReadOnly = True
        Me.gridView.OptionsView.ShowGroupPanel = False
        '
        'grdColCustomerID
        '
        Me.grdColCustomerID.Caption = "Customer #"
        Me.grdColCustomerID.FieldName = "CustID"
        Me.grdColCustomerID.Name = "grdColCustomerID"
        Me.grdColCustomerID.Visible = True
        Me.grdColCustomerID.VisibleIndex = 0
        '
        'grdColCustName
        '
        Me.grdColCustName.Caption = "Customer Name"
        Me.grdColCustName.FieldName = "CustName"
        Me.grdColCustName.Name = "grdColCustName"
        Me.grdColCustName.Visible = True
        Me.grdColCustName.VisibleIndex = 1
        '
        'grdColEmailAddresses
        '
        Me.grdColEmailAddresses.Caption = "Email Addresses"
        Me.grdColEmailAddresses.FieldName = "EmailAddresses"
        Me.grdColEmailAddresses.Name = "grdColEmailAddresses"
        '
        'grdColCCEmailAddresses
        '
        Me.grdColCCEmailAddresses.Caption = "Cc Email Addresses"
        Me.grdColCCEmailAddresses.FieldName = "CCEmailAddresses"
        Me.grdColCCEmailAddresses.Name = "grdColCCEmailAddresses"
        '
        'grdColReplyToEmail
        '
        Me.grdColReplyToEmail.Caption = "ReplyTo Email Address"
        Me.grdColReplyToEmail.FieldName = "ReplyToEmailAddress"
        Me.grdColReplyToEmail.Name = "grdColReplyToEmail"
        Me.grdColReplyToEmail.Visible = True
        Me.grdColReplyToEmail.VisibleIndex = 2
        '
        'grdColSubject
        '
        Me.grdColSubject.Caption = "Subject"
        Me.grdColSubject.FieldName = "Subject"
        Me.grdColSubject.Name = "grdColSubject"
        Me.grdColSubject.Visible = True
        Me.grdColSubject.VisibleIndex = 3
        '
        'grdColTextBody
        '
        Me.grdColTextBody.Caption = "Body of Email"
        Me.grdColTextBody.FieldName = "TextBody"
        Me.grdColTextBody.Name = "grdColTextBody"
        Me.grdColTextBody.Visible = True
        Me.grdColTextBody.VisibleIndex = 4
        '
        'frmEditEmailCustomers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(883, 498)
        Me.Controls.Add(Me.RibbonStatusBar1)
        Me.Controls.Add(Me.gridControl)
        Me.Controls.Add(Me.ribbonControl)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(640, 311)
        Me.Name = "frmEditEmailCustomers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UO Email Customers"
        Me.mnuStationGrid.ResumeLayout(False)
        CType(Me.ribbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnuStationGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmiEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiEnabled As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiMoveDown As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ribbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Private WithEvents bbiPrintPreview As DevExpress.XtraBars.BarButtonItem
    Private WithEvents bbiNew As DevExpress.XtraBars.BarButtonItem
    Private WithEvents bbiEdit As DevExpress.XtraBars.BarButtonItem
    Private WithEvents bbiDelete As DevExpress.XtraBars.BarButtonItem
    Private WithEvents bbiRefresh As DevExpress.XtraBars.BarButtonItem
    Private WithEvents ribbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Private WithEvents ribbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private WithEvents ribbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private WithEvents gridControl As DevExpress.XtraGrid.GridControl
    Private WithEvents gridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents grdColCustomerID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColCustName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColEmailAddresses As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColCCEmailAddresses As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColReplyToEmail As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColSubject As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents grdColTextBody As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RibbonStatusBar1 As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents bsiRecordsCount As DevExpress.XtraBars.BarStaticItem
End Class
