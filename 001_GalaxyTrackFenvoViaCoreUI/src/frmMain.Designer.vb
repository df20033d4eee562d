<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuBar = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileLogin = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditStations = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditUsers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMaintainOrdersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PickOrdersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpIndex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.tsslCoreServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslGalaxyTrackDBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslSage500DBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlStationStatus = New System.Windows.Forms.Panel()
        Me.dgvStationStatus = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEnabled = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
        Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
        Me.CustomerPackListEmailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuBar.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.pnlStationStatus.SuspendLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuBar
        '
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
        Me.MenuBar.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Size = New System.Drawing.Size(730, 24)
        Me.MenuBar.TabIndex = 3
        Me.MenuBar.Text = "MenuBar"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileLogin, Me.ToolStripMenuItem1, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileLogin
        '
        Me.mnuFileLogin.Name = "mnuFileLogin"
        Me.mnuFileLogin.Size = New System.Drawing.Size(104, 22)
        Me.mnuFileLogin.Text = "&Login"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(101, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(104, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsEditStations, Me.mnuToolsEditUsers, Me.mnuMaintainOrdersToolStripMenuItem, Me.PickOrdersToolStripMenuItem, Me.CustomerPackListEmailsToolStripMenuItem, Me.ToolStripMenuItem2, Me.mnuToolsOptions})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(46, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsEditStations
        '
        Me.mnuToolsEditStations.Name = "mnuToolsEditStations"
        Me.mnuToolsEditStations.Size = New System.Drawing.Size(209, 22)
        Me.mnuToolsEditStations.Text = "&Check Stations"
        '
        'mnuToolsEditUsers
        '
        Me.mnuToolsEditUsers.Name = "mnuToolsEditUsers"
        Me.mnuToolsEditUsers.Size = New System.Drawing.Size(209, 22)
        Me.mnuToolsEditUsers.Text = "Manage &Operators"
        '
        'mnuMaintainOrdersToolStripMenuItem
        '
        Me.mnuMaintainOrdersToolStripMenuItem.Name = "mnuMaintainOrdersToolStripMenuItem"
        Me.mnuMaintainOrdersToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.mnuMaintainOrdersToolStripMenuItem.Text = "Maintain Orders"
        '
        'PickOrdersToolStripMenuItem
        '
        Me.PickOrdersToolStripMenuItem.Name = "PickOrdersToolStripMenuItem"
        Me.PickOrdersToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.PickOrdersToolStripMenuItem.Text = "Open Sales Orders"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(206, 6)
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.Name = "mnuToolsOptions"
        Me.mnuToolsOptions.Size = New System.Drawing.Size(209, 22)
        Me.mnuToolsOptions.Text = "&Options"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpIndex, Me.mnuHelpSearch, Me.mnuHelpSeparator1, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpContents.Text = "&Contents"
        '
        'mnuHelpIndex
        '
        Me.mnuHelpIndex.Name = "mnuHelpIndex"
        Me.mnuHelpIndex.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpIndex.Text = "&Index..."
        '
        'mnuHelpSearch
        '
        Me.mnuHelpSearch.Name = "mnuHelpSearch"
        Me.mnuHelpSearch.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpSearch.Text = "&Search..."
        '
        'mnuHelpSeparator1
        '
        Me.mnuHelpSeparator1.Name = "mnuHelpSeparator1"
        Me.mnuHelpSeparator1.Size = New System.Drawing.Size(119, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(122, 22)
        Me.mnuHelpAbout.Text = "&About..."
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslCoreServiceStatus, Me.tsslGalaxyTrackDBStatus, Me.tsslSage500DBStatus})
        Me.StatusBar.Location = New System.Drawing.Point(0, 251)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.ShowItemToolTips = True
        Me.StatusBar.Size = New System.Drawing.Size(730, 31)
        Me.StatusBar.TabIndex = 4
        Me.StatusBar.Text = "StatusBar"
        '
        'tsslCoreServiceStatus
        '
        Me.tsslCoreServiceStatus.AutoSize = False
        Me.tsslCoreServiceStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslCoreServiceStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslCoreServiceStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslCoreServiceStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslCoreServiceStatus.Name = "tsslCoreServiceStatus"
        Me.tsslCoreServiceStatus.Size = New System.Drawing.Size(170, 23)
        '
        'tsslGalaxyTrackDBStatus
        '
        Me.tsslGalaxyTrackDBStatus.AutoSize = False
        Me.tsslGalaxyTrackDBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslGalaxyTrackDBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslGalaxyTrackDBStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslGalaxyTrackDBStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslGalaxyTrackDBStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslGalaxyTrackDBStatus.Name = "tsslGalaxyTrackDBStatus"
        Me.tsslGalaxyTrackDBStatus.Size = New System.Drawing.Size(270, 23)
        '
        'tsslSage500DBStatus
        '
        Me.tsslSage500DBStatus.AutoSize = False
        Me.tsslSage500DBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
        Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslSage500DBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslSage500DBStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslSage500DBStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslSage500DBStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslSage500DBStatus.Name = "tsslSage500DBStatus"
        Me.tsslSage500DBStatus.Size = New System.Drawing.Size(270, 23)
        '
        'pnlStationStatus
        '
        Me.pnlStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStationStatus.Controls.Add(Me.dgvStationStatus)
        Me.pnlStationStatus.Controls.Add(Me.chkMinimizeToSysTray)
        Me.pnlStationStatus.Controls.Add(Me.chkKeepWindowOnTop)
        Me.pnlStationStatus.Location = New System.Drawing.Point(0, 30)
        Me.pnlStationStatus.Name = "pnlStationStatus"
        Me.pnlStationStatus.Size = New System.Drawing.Size(730, 221)
        Me.pnlStationStatus.TabIndex = 5
        '
        'dgvStationStatus
        '
        Me.dgvStationStatus.AllowUserToAddRows = False
        Me.dgvStationStatus.AllowUserToDeleteRows = False
        Me.dgvStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvStationStatus.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.dgvStationStatus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStationStatus.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colDescription, Me.colIPAddress, Me.colIPStatus, Me.colEnabled, Me.colStatus})
        Me.dgvStationStatus.Location = New System.Drawing.Point(12, 12)
        Me.dgvStationStatus.MultiSelect = False
        Me.dgvStationStatus.Name = "dgvStationStatus"
        Me.dgvStationStatus.ReadOnly = True
        Me.dgvStationStatus.RowHeadersVisible = False
        Me.dgvStationStatus.Size = New System.Drawing.Size(706, 167)
        Me.dgvStationStatus.TabIndex = 3
        '
        'colName
        '
        Me.colName.HeaderText = "Station"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'colDescription
        '
        Me.colDescription.HeaderText = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        '
        'colIPAddress
        '
        Me.colIPAddress.HeaderText = "IP Address"
        Me.colIPAddress.Name = "colIPAddress"
        Me.colIPAddress.ReadOnly = True
        '
        'colIPStatus
        '
        Me.colIPStatus.HeaderText = "Connection Status"
        Me.colIPStatus.Name = "colIPStatus"
        Me.colIPStatus.ReadOnly = True
        '
        'colEnabled
        '
        Me.colEnabled.HeaderText = "User"
        Me.colEnabled.Name = "colEnabled"
        Me.colEnabled.ReadOnly = True
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        '
        'chkMinimizeToSysTray
        '
        Me.chkMinimizeToSysTray.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkMinimizeToSysTray.AutoSize = True
        Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(170, 194)
        Me.chkMinimizeToSysTray.Name = "chkMinimizeToSysTray"
        Me.chkMinimizeToSysTray.Size = New System.Drawing.Size(139, 17)
        Me.chkMinimizeToSysTray.TabIndex = 2
        Me.chkMinimizeToSysTray.Text = "Minimize to system tray"
        Me.chkMinimizeToSysTray.UseVisualStyleBackColor = True
        '
        'chkKeepWindowOnTop
        '
        Me.chkKeepWindowOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkKeepWindowOnTop.AutoSize = True
        Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(17, 194)
        Me.chkKeepWindowOnTop.Name = "chkKeepWindowOnTop"
        Me.chkKeepWindowOnTop.Size = New System.Drawing.Size(130, 17)
        Me.chkKeepWindowOnTop.TabIndex = 1
        Me.chkKeepWindowOnTop.Text = "Keep window on top"
        Me.chkKeepWindowOnTop.UseVisualStyleBackColor = True
        '
        'CustomerPackListEmailsToolStripMenuItem
        '
        Me.CustomerPackListEmailsToolStripMenuItem.Name = "CustomerPackListEmailsToolStripMenuItem"
        Me.CustomerPackListEmailsToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.CustomerPackListEmailsToolStripMenuItem.Text = "Customer Pack List Emails"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 282)
        Me.Controls.Add(Me.pnlStationStatus)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(746, 320)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.pnlStationStatus.ResumeLayout(False)
        Me.pnlStationStatus.PerformLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpIndex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslGalaxyTrackDBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
    Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents tsslCoreServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents dgvStationStatus As System.Windows.Forms.DataGridView
    Friend WithEvents tsslSage500DBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuToolsEditUsers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileLogin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEnabled As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMaintainOrdersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PickOrdersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomerPackListEmailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
