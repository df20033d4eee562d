<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.lblOptionName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.xtcMenu = New DevExpress.XtraTab.XtraTabControl()
        Me.tabGeneral = New DevExpress.XtraTab.XtraTabPage()
        Me.tabDatabase = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.chkGalaxyTrackUseSqlLogin = New DevExpress.XtraEditors.CheckEdit()
        Me.btnGalaxyTrackTestSqlConnectionString = New System.Windows.Forms.Button()
        Me.txtGalaxyTrackInitialCatalog = New System.Windows.Forms.TextBox()
        Me.pnlSnapshotSQLLogin = New System.Windows.Forms.Panel()
        Me.txtGalaxyTrackSqlUser = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtGalaxyTrackSQLPassword = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtGalaxyTrackSQLDataSource = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tabSMTP = New DevExpress.XtraTab.XtraTabPage()
        Me.grpSMTPServer = New DevExpress.XtraEditors.GroupControl()
        Me.txtSMTPPort = New System.Windows.Forms.TextBox()
        Me.txtSMTPUserName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSMTPPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSMTPServer = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnRefreshSMTPSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSMTPTestConnection = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.xtcMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtcMenu.SuspendLayout()
        Me.tabDatabase.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.chkGalaxyTrackUseSqlLogin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSnapshotSQLLogin.SuspendLayout()
        Me.tabSMTP.SuspendLayout()
        CType(Me.grpSMTPServer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSMTPServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOptionName
        '
        Me.lblOptionName.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblOptionName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptionName.Location = New System.Drawing.Point(39, 442)
        Me.lblOptionName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblOptionName.Name = "lblOptionName"
        Me.lblOptionName.Size = New System.Drawing.Size(370, 24)
        Me.lblOptionName.TabIndex = 1
        Me.lblOptionName.Text = "[Optionname]"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(529, 442)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(610, 442)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(11, 426)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(674, 2)
        Me.lblSeparator.TabIndex = 3
        '
        'xtcMenu
        '
        Me.xtcMenu.AppearancePage.Header.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xtcMenu.AppearancePage.Header.Options.UseFont = True
        Me.xtcMenu.AppearancePage.HeaderActive.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xtcMenu.AppearancePage.HeaderActive.Options.UseFont = True
        Me.xtcMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.xtcMenu.HeaderLocation = DevExpress.XtraTab.TabHeaderLocation.Top
        Me.xtcMenu.HeaderOrientation = DevExpress.XtraTab.TabOrientation.Horizontal
        Me.xtcMenu.Location = New System.Drawing.Point(0, 0)
        Me.xtcMenu.LookAndFeel.SkinName = "Caramel"
        Me.xtcMenu.LookAndFeel.UseDefaultLookAndFeel = False
        Me.xtcMenu.Name = "xtcMenu"
        Me.xtcMenu.SelectedTabPage = Me.tabSMTP
        Me.xtcMenu.ShowHeaderFocus = DevExpress.Utils.DefaultBoolean.[True]
        Me.xtcMenu.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.xtcMenu.Size = New System.Drawing.Size(696, 411)
        Me.xtcMenu.TabIndex = 7
        Me.xtcMenu.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabGeneral, Me.tabSMTP, Me.tabDatabase})
        Me.xtcMenu.TabPageWidth = 120
        '
        'tabGeneral
        '
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(559, 409)
        Me.tabGeneral.Text = "General"
        '
        'tabDatabase
        '
        Me.tabDatabase.Controls.Add(Me.GroupControl1)
        Me.tabDatabase.Name = "tabDatabase"
        Me.tabDatabase.Padding = New System.Windows.Forms.Padding(10)
        Me.tabDatabase.PageEnabled = False
        Me.tabDatabase.PageVisible = False
        Me.tabDatabase.Size = New System.Drawing.Size(559, 409)
        Me.tabDatabase.Text = "Database"
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.CaptionImageOptions.Image = CType(resources.GetObject("GroupControl1.CaptionImageOptions.Image"), System.Drawing.Image)
        Me.GroupControl1.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.GroupControl1.Controls.Add(Me.chkGalaxyTrackUseSqlLogin)
        Me.GroupControl1.Controls.Add(Me.btnGalaxyTrackTestSqlConnectionString)
        Me.GroupControl1.Controls.Add(Me.txtGalaxyTrackInitialCatalog)
        Me.GroupControl1.Controls.Add(Me.pnlSnapshotSQLLogin)
        Me.GroupControl1.Controls.Add(Me.Label10)
        Me.GroupControl1.Controls.Add(Me.txtGalaxyTrackSQLDataSource)
        Me.GroupControl1.Controls.Add(Me.Label2)
        Me.GroupControl1.Location = New System.Drawing.Point(13, 13)
        Me.GroupControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(541, 119)
        Me.GroupControl1.TabIndex = 12
        Me.GroupControl1.Text = "Connection String: GalaxyTrack"
        '
        'chkGalaxyTrackUseSqlLogin
        '
        Me.chkGalaxyTrackUseSqlLogin.Location = New System.Drawing.Point(287, 26)
        Me.chkGalaxyTrackUseSqlLogin.Name = "chkGalaxyTrackUseSqlLogin"
        Me.chkGalaxyTrackUseSqlLogin.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGalaxyTrackUseSqlLogin.Properties.Appearance.Options.UseFont = True
        Me.chkGalaxyTrackUseSqlLogin.Properties.Caption = "SQL Login"
        Me.chkGalaxyTrackUseSqlLogin.Size = New System.Drawing.Size(114, 20)
        Me.chkGalaxyTrackUseSqlLogin.TabIndex = 13
        '
        'btnGalaxyTrackTestSqlConnectionString
        '
        Me.btnGalaxyTrackTestSqlConnectionString.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGalaxyTrackTestSqlConnectionString.Location = New System.Drawing.Point(5, 82)
        Me.btnGalaxyTrackTestSqlConnectionString.Name = "btnGalaxyTrackTestSqlConnectionString"
        Me.btnGalaxyTrackTestSqlConnectionString.Size = New System.Drawing.Size(170, 32)
        Me.btnGalaxyTrackTestSqlConnectionString.TabIndex = 9
        Me.btnGalaxyTrackTestSqlConnectionString.Text = "Test Connection String"
        Me.btnGalaxyTrackTestSqlConnectionString.UseVisualStyleBackColor = True
        '
        'txtGalaxyTrackInitialCatalog
        '
        Me.txtGalaxyTrackInitialCatalog.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackInitialCatalog.Location = New System.Drawing.Point(94, 54)
        Me.txtGalaxyTrackInitialCatalog.Name = "txtGalaxyTrackInitialCatalog"
        Me.txtGalaxyTrackInitialCatalog.Size = New System.Drawing.Size(174, 23)
        Me.txtGalaxyTrackInitialCatalog.TabIndex = 3
        '
        'pnlSnapshotSQLLogin
        '
        Me.pnlSnapshotSQLLogin.Controls.Add(Me.txtGalaxyTrackSqlUser)
        Me.pnlSnapshotSQLLogin.Controls.Add(Me.Label11)
        Me.pnlSnapshotSQLLogin.Controls.Add(Me.Label12)
        Me.pnlSnapshotSQLLogin.Controls.Add(Me.txtGalaxyTrackSQLPassword)
        Me.pnlSnapshotSQLLogin.Location = New System.Drawing.Point(289, 48)
        Me.pnlSnapshotSQLLogin.Name = "pnlSnapshotSQLLogin"
        Me.pnlSnapshotSQLLogin.Size = New System.Drawing.Size(242, 60)
        Me.pnlSnapshotSQLLogin.TabIndex = 10
        '
        'txtGalaxyTrackSqlUser
        '
        Me.txtGalaxyTrackSqlUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSqlUser.Location = New System.Drawing.Point(76, 4)
        Me.txtGalaxyTrackSqlUser.Name = "txtGalaxyTrackSqlUser"
        Me.txtGalaxyTrackSqlUser.Size = New System.Drawing.Size(157, 23)
        Me.txtGalaxyTrackSqlUser.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(46, 15)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Login:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(10, 35)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 15)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Password:"
        '
        'txtGalaxyTrackSQLPassword
        '
        Me.txtGalaxyTrackSQLPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSQLPassword.Location = New System.Drawing.Point(76, 32)
        Me.txtGalaxyTrackSQLPassword.Name = "txtGalaxyTrackSQLPassword"
        Me.txtGalaxyTrackSQLPassword.Size = New System.Drawing.Size(157, 23)
        Me.txtGalaxyTrackSQLPassword.TabIndex = 7
        Me.txtGalaxyTrackSQLPassword.UseSystemPasswordChar = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(83, 15)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Initial Catalog:"
        '
        'txtGalaxyTrackSQLDataSource
        '
        Me.txtGalaxyTrackSQLDataSource.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSQLDataSource.Location = New System.Drawing.Point(94, 28)
        Me.txtGalaxyTrackSQLDataSource.Name = "txtGalaxyTrackSQLDataSource"
        Me.txtGalaxyTrackSQLDataSource.Size = New System.Drawing.Size(174, 23)
        Me.txtGalaxyTrackSQLDataSource.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Data Source:"
        '
        'tabSMTP
        '
        Me.tabSMTP.Controls.Add(Me.btnRefreshSMTPSettings)
        Me.tabSMTP.Controls.Add(Me.grpSMTPServer)
        Me.tabSMTP.Name = "tabSMTP"
        Me.tabSMTP.Size = New System.Drawing.Size(559, 409)
        Me.tabSMTP.Text = "SMTP Server"
        '
        'grpSMTPServer
        '
        Me.grpSMTPServer.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSMTPServer.AppearanceCaption.Options.UseFont = True
        Me.grpSMTPServer.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.grpSMTPServer.CaptionImageOptions.SvgImage = CType(resources.GetObject("grpSMTPServer.CaptionImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.grpSMTPServer.CaptionImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.grpSMTPServer.Controls.Add(Me.btnSMTPTestConnection)
        Me.grpSMTPServer.Controls.Add(Me.Label3)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPUserName)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPPassword)
        Me.grpSMTPServer.Controls.Add(Me.Label1)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPPort)
        Me.grpSMTPServer.Controls.Add(Me.Label4)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPServer)
        Me.grpSMTPServer.Controls.Add(Me.Label5)
        Me.grpSMTPServer.Enabled = False
        Me.grpSMTPServer.Location = New System.Drawing.Point(8, 11)
        Me.grpSMTPServer.LookAndFeel.UseDefaultLookAndFeel = False
        Me.grpSMTPServer.Name = "grpSMTPServer"
        Me.grpSMTPServer.Size = New System.Drawing.Size(540, 151)
        Me.grpSMTPServer.TabIndex = 13
        Me.grpSMTPServer.Text = "SMTP Server"
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMTPPort.Location = New System.Drawing.Point(55, 62)
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Size = New System.Drawing.Size(54, 23)
        Me.txtSMTPPort.TabIndex = 3
        '
        'txtSMTPUserName
        '
        Me.txtSMTPUserName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMTPUserName.Location = New System.Drawing.Point(343, 33)
        Me.txtSMTPUserName.Name = "txtSMTPUserName"
        Me.txtSMTPUserName.Size = New System.Drawing.Size(192, 23)
        Me.txtSMTPUserName.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(269, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Username:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(277, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Password:"
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMTPPassword.Location = New System.Drawing.Point(343, 62)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.Size = New System.Drawing.Size(192, 23)
        Me.txtSMTPPassword.TabIndex = 7
        Me.txtSMTPPassword.UseSystemPasswordChar = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(17, 63)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Port:"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMTPServer.Location = New System.Drawing.Point(55, 33)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(194, 23)
        Me.txtSMTPServer.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 15)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Server:"
        '
        'btnRefreshSMTPSettings
        '
        Me.btnRefreshSMTPSettings.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefreshSMTPSettings.Appearance.Options.UseFont = True
        Me.btnRefreshSMTPSettings.ImageOptions.SvgImage = CType(resources.GetObject("btnRefreshSMTPSettings.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRefreshSMTPSettings.Location = New System.Drawing.Point(402, 168)
        Me.btnRefreshSMTPSettings.Name = "btnRefreshSMTPSettings"
        Me.btnRefreshSMTPSettings.Size = New System.Drawing.Size(146, 44)
        Me.btnRefreshSMTPSettings.TabIndex = 14
        Me.btnRefreshSMTPSettings.Text = "Refresh"
        '
        'btnSMTPTestConnection
        '
        Me.btnSMTPTestConnection.Location = New System.Drawing.Point(10, 116)
        Me.btnSMTPTestConnection.Name = "btnSMTPTestConnection"
        Me.btnSMTPTestConnection.Size = New System.Drawing.Size(117, 30)
        Me.btnSMTPTestConnection.TabIndex = 8
        Me.btnSMTPTestConnection.Text = "Test Connection"
        Me.btnSMTPTestConnection.Visible = False
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(696, 477)
        Me.ControlBox = False
        Me.Controls.Add(Me.xtcMenu)
        Me.Controls.Add(Me.lblOptionName)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        CType(Me.xtcMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtcMenu.ResumeLayout(False)
        Me.tabDatabase.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.chkGalaxyTrackUseSqlLogin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSnapshotSQLLogin.ResumeLayout(False)
        Me.pnlSnapshotSQLLogin.PerformLayout()
        Me.tabSMTP.ResumeLayout(False)
        CType(Me.grpSMTPServer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSMTPServer.ResumeLayout(False)
        Me.grpSMTPServer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblOptionName As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblSeparator As Label
    Friend WithEvents xtcMenu As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabGeneral As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabDatabase As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnGalaxyTrackTestSqlConnectionString As Button
    Friend WithEvents txtGalaxyTrackInitialCatalog As TextBox
    Friend WithEvents pnlSnapshotSQLLogin As Panel
    Friend WithEvents txtGalaxyTrackSqlUser As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtGalaxyTrackSQLPassword As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtGalaxyTrackSQLDataSource As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents chkGalaxyTrackUseSqlLogin As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents tabSMTP As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents grpSMTPServer As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Label3 As Label
    Friend WithEvents txtSMTPUserName As TextBox
    Friend WithEvents txtSMTPPassword As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtSMTPPort As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtSMTPServer As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents btnRefreshSMTPSettings As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSMTPTestConnection As DevExpress.XtraEditors.SimpleButton
End Class
