' Shows a live grid of stations and status-bar labels for the core service and two databases, and
' puts the station, user, order and options dialogs behind an operator login. InitApp resets the
' logger, creates the login control and the CoreUIClientControl, and hooks the client's connection
' event and the shared CoreUICallbackHandler events. KillApp unhooks them and shuts both objects
' down; the pair runs at load and close and again after the Options dialog. Callback events can
' arrive off the UI thread and are re-posted with BeginInvoke before any control is touched. Grid
' rows are found by the text in their Name cell and arranged by the configured station view order.
Imports System.Text.RegularExpressions
Imports RenleTro
Imports RenleTro.Windows.Forms
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Threading

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' ServiceStateChanged compares incoming ServiceName values against these strings, so a label
    ''' only updates when the service sends exactly this text.
    ''' </summary>
    Private Const GalaxyTrackDBDisplayName As String = "GalaxyTrack DB"
    Private Const Sage500DBDisplayName As String = "Sage500 DB"

    Private Const AppTitle = "GalaxyTrack Core - FenvoVia"

    ''' <summary>
    ''' Cell indexes into each grid row; they must follow the grid's column order, because rows
    ''' built with CreateCells get one cell per column in that order.
    ''' </summary>
    Private Const StatusNameCol As Integer = 0
    Private Const StatusDescriptionCol As Integer = 1
    Private Const StatusIPAddressCol As Integer = 2
    Private Const StatusIPStatusCol As Integer = 3
    Private Const StatusUserCol As Integer = 4
    Private Const StatusStatusCol As Integer = 5

    ''' <summary>
    ''' Declared WithEvents, so when InitApp assigns a new LoginControl the Handles clause on
    ''' loginCtrl_Inactivity moves to the new instance.
    ''' </summary>
    Private WithEvents loginCtrl As LoginControl

    ''' <summary>
    ''' Stays False until RestoreWindowState copies the saved setting in through the
    ''' MinimizeToSysTray property.
    ''' </summary>
    Private mMinimizeToSysTray As Boolean = False
    Private mTrayMgr As MinToSysTrayMgr
    Private mStations As List(Of StationMaster)
    Private mCCClientCtrl As CoreUIClientControl

    ''' <summary>
    ''' Matches four dot-separated octets, each 0 to 255. It has no anchors, so the double-click
    ''' handler wraps it in ^ and $ to require the whole cell text to match.
    ''' </summary>
    Private Const IPAddressPattern As String = "(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Text = AppTitle
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        dgvStationStatus.Rows.Clear()

        ' The tray manager is created before RestoreWindowState because the MinimizeToSysTray
        ' setter forwards to mTrayMgr only when it is not Nothing.
        mTrayMgr = New MinToSysTrayMgr(Me, mMinimizeToSysTray)

        RestoreWindowState()
        ' Both checkboxes are synced after the saved state is restored, so they show the restored
        ' values.
        chkKeepWindowOnTop.Checked = TopMost
        chkMinimizeToSysTray.Checked = If(mTrayMgr IsNot Nothing, mTrayMgr.Enabled, False)

        ' The form is painted before InitApp starts the client, so the window is visible while the
        ' connection begins.
        Refresh()

        InitApp()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Window state is saved before KillApp, while the form's bounds and flags can still be
        ' read.
        SaveWindowState()

        KillApp()
    End Sub

    Protected Property KeepWindowOnTop As Boolean
        Get
            Return TopMost
        End Get
        Set(value As Boolean)
            ' The change guard stops a loop: setting the checkbox raises CheckedChanged, which
            ' calls this setter again with the same value, and that call does nothing.
            If (value <> TopMost) Then
                TopMost = value
                chkKeepWindowOnTop.Checked = TopMost
            End If
        End Set
    End Property

    Protected Property MinimizeToSysTray As Boolean
        Get
            Return mMinimizeToSysTray
        End Get
        Set(value As Boolean)
            ' Same guard as KeepWindowOnTop; it also keeps the tray manager in step with the
            ' checkbox whichever side started the change.
            If (value <> mMinimizeToSysTray) Then
                mMinimizeToSysTray = value
                If (mTrayMgr IsNot Nothing) Then
                    mTrayMgr.Enabled = mMinimizeToSysTray
                End If
                chkMinimizeToSysTray.Checked = MinimizeToSysTray
            End If
        End Set
    End Property

    Private Sub mnuFileLogin_Click(sender As Object, e As EventArgs) Handles mnuFileLogin.Click
        ' The login control gets the current user list from the service each time, so users added
        ' since startup can log in.
        loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
    End Sub

    ''' <summary>
    ''' The operator who left the panel idle past the timeout is logged out.
    ''' </summary>
    Private Sub loginCtrl_Inactivity(sender As LoginControl) Handles loginCtrl.Inactivity
        sender.LogOutUser()
    End Sub

    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuToolsEditStations_Click(sender As Object, e As EventArgs) Handles mnuToolsEditStations.Click

        ' If no one is logged in, a login is offered first; the second check exits when that login
        ' did not succeed.
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frmConfig As New frmEditStations
            frmConfig.ShowDialog()
            ' Order changes only move existing rows. A config change reloads the station list on
            ' the client and passes each station to StationUpdated, which updates rows it finds
            ' and adds the rest.
            If frmConfig.StnViewOrderChanged Then
                Me.ReOrderStationView()
            End If
            If frmConfig.StnConfigChanged Then
                mCCClientCtrl.UpdateStationList()
                Dim stnList = mCCClientCtrl.GetAllStations()
                For Each station In stnList
                    Me.StationUpdated(station)
                Next
            End If
        End Using
    End Sub

    Private Sub mnuToolsEditUsers_Click(sender As Object, e As EventArgs) Handles mnuToolsEditUsers.Click
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frmConfig As New frmEditUsers
            frmConfig.ShowDialog()
        End Using
    End Sub

    Private Sub mnuMaintainOrdersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles mnuMaintainOrdersToolStripMenuItem.Click
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frmConfig As New frmMaintainOrders(loginCtrl.CurrentUser)
            frmConfig.ShowDialog()
        End Using
    End Sub

    Private Sub PickOrdersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PickOrdersToolStripMenuItem.Click
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frmConfig As New frmOpenSalesOrders
            frmConfig.ShowDialog()
        End Using
    End Sub

    Private Sub CustomerPackListEmailsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CustomerPackListEmailsToolStripMenuItem.Click
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frm As New frmEditEmailCustomers
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub mnuToolsOptions_Click(sender As Object, e As EventArgs) Handles mnuToolsOptions.Click
        If Not loginCtrl.UserLoggedIn Then
            loginCtrl.LogInUser(mCCClientCtrl.GetAllUsers)
        End If
        If Not loginCtrl.UserLoggedIn Then Exit Sub

        Using frmOptns As New frmOptions
            frmOptns.ShowDialog()
            ' KillApp stops the old client and monitor and takes their handlers off; InitApp then
            ' rebuilds the logger and replaces loginCtrl and mCCClientCtrl, so changed options take
            ' effect.
            KillApp()
            InitApp()
        End Using
    End Sub

    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        AboutBox.Show()
    End Sub

    Private Sub chkKeepWindowOnTop_CheckedChanged(sender As Object, e As EventArgs) Handles chkKeepWindowOnTop.CheckedChanged
        KeepWindowOnTop = chkKeepWindowOnTop.Checked
    End Sub

    Private Sub chkMinimizeToSysTray_CheckedChanged(sender As Object, e As EventArgs) Handles chkMinimizeToSysTray.CheckedChanged
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub

    Private Sub StationChanged(e As StationEventType, p As StationInfo)
        Try
            If InvokeRequired Then
                ' The call is re-posted to the UI thread with the same arguments and this
                ' invocation returns; the posted call then runs with InvokeRequired False.
                BeginInvoke(New StationChangedDelegate(AddressOf StationChanged), e, p)
                Exit Sub
            End If

            Select Case e
                ' ConnStarted and Added go through StationUpdated, which updates a row in place
                ' when one exists.
                Case StationEventType.ConnStarted
                    Me.StationUpdated(p)
                ' A connection stop only refreshes a row that already exists; a station not in the
                ' grid is ignored, unlike ConnStarted and Added.
                Case StationEventType.ConnStopped
                    Me.StationConnectionChanged(p)
                Case StationEventType.Added
                    Me.StationUpdated(p)
                Case StationEventType.Removed
                    Me.StationRemoved(p)
                Case StationEventType.StatusChanged
                    Me.StationStatusChanged(p)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ServiceStateChanged(p As ServiceStatus)
        Try
            If InvokeRequired Then
                BeginInvoke(New ServiceStateChangedDelegate(AddressOf ServiceStateChanged), p)
                Exit Sub
            End If

            ' Services with any other name are ignored. Only the Running state turns a label
            ' green; every other state shows State Unknown.
            Select Case p.ServiceName
                Case GalaxyTrackDBDisplayName
                    UpdateDBStateStatus(tsslGalaxyTrackDBStatus, GalaxyTrackDBDisplayName, p.State)
                Case Sage500DBDisplayName
                    UpdateDBStateStatus(tsslSage500DBStatus, Sage500DBDisplayName, p.State)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub InitApp()

        ' The logger list is cleared before a new FileLogger is added, so running InitApp again
        ' after KillApp leaves one file logger, not two.
        AppLogger.Clear()
        AppLogger.Add(New FileLogger(LogLevel.Debug))
        AppLogger.LogMsgUncond(LogLevel.Info, "{0} v{1} started (in {2} mode)", My.Application.Info.Title, My.Application.Info.Version, If(ControlApp.Silent, "Silent", "Normal"))

        ' All three status labels start red and stay so until the connection event and service
        ' states report otherwise.
        UpdateBSStatus(tsslCoreServiceStatus, "Services", False)
        UpdateDBStateStatus(tsslGalaxyTrackDBStatus, GalaxyTrackDBDisplayName, ServiceStatus.ServiceState.Unknown)
        UpdateDBStateStatus(tsslSage500DBStatus, Sage500DBDisplayName, ServiceStatus.ServiceState.Unknown)

        ' The argument is a ten-minute TimeSpan, passed to LoginControl's constructor.
        loginCtrl = New LoginControl(New TimeSpan(0, 10, 0))
        loginCtrl.Start()
        mCCClientCtrl = New CoreUIClientControl(App.Configuration.CoreEndpointName)
        ' The handlers are attached before Start, so events raised once the client is running
        ' reach this form. The two callback events are shared, hooked on the type rather than on
        ' the client instance.
        AddHandler mCCClientCtrl.ConnectionStatusChanged, AddressOf CoreWSClient_ConnectionStatusChanged
        AddHandler CoreUICallbackHandler.StationEvent, AddressOf StationChanged
        AddHandler CoreUICallbackHandler.ServiceStateStateChanged, AddressOf ServiceStateChanged
        mCCClientCtrl.Start()

    End Sub

    Private Sub KillApp()

        ' The three handlers are removed together because InitApp adds them together. If the
        ' shared events kept their old handlers, the next InitApp would add second copies and each
        ' event would be handled twice.
        If (mCCClientCtrl IsNot Nothing) Then
            RemoveHandler mCCClientCtrl.ConnectionStatusChanged, AddressOf CoreWSClient_ConnectionStatusChanged
            RemoveHandler CoreUICallbackHandler.StationEvent, AddressOf StationChanged
            RemoveHandler CoreUICallbackHandler.ServiceStateStateChanged, AddressOf ServiceStateChanged
        End If

        ' Both the client and the login control are handed to ThreadManager for shutdown in one
        ' call.
        ThreadManager.ShutdownThreads(3000, mCCClientCtrl, loginCtrl)

        AppLogger.LogMsgUncond(LogLevel.Info, "{0} closed", My.Application.Info.Title)
    End Sub

    Private Sub StationAdded(ByVal p As StationInfo)
        Dim row As New DataGridViewRow
        ' CreateCells gives the row one cell per grid column, so the column-index constants can be
        ' used before the row is in the grid.
        row.CreateCells(dgvStationStatus)

        Me.SuspendLayout()

        UpdateTblRowFromStationMaster(row, p)

        ' The row is filled before it is added, then ReOrderStationView moves it into its
        ' configured position if its name is listed.
        dgvStationStatus.Rows.Add(row)
        ReOrderStationView()

        Me.ResumeLayout()
    End Sub

    Private Sub StationUpdated(ByVal p As StationInfo)
        ' UniqueID is the lookup key; when no row matches, the station is treated as new and
        ' appended.
        Dim row As DataGridViewRow = FindStationRow(p.UniqueID)

        If row IsNot Nothing Then
            'station exists in grid view, update
            UpdateTblRowFromStationMaster(row, p)
        Else
            StationAdded(p)
        End If
    End Sub

    Private Sub StationRemoved(ByVal p As StationInfo)
        Dim v As DataGridViewRow = FindStationRow(p.UniqueID)
        ' Removing a station that has no row does nothing.
        If v IsNot Nothing Then dgvStationStatus.Rows.Remove(v)
    End Sub

    Private Sub StationConnectionChanged(ByVal p As StationInfo)
        Dim row As DataGridViewRow = FindStationRow(p.UniqueID)

        If row IsNot Nothing Then
            ' The IP column and running flag come from the StationInfo; station status is shown
            ' only when online, otherwise the user and status cells are blanked.
            UpdateListRowFromStationCCStatus(row, p)
            If p.IsOnLine Then
                UpdateTblRowFromStationStatus(row, p.StnStatus)
            Else
                UpdateTblRowFromStationOffLine(row)
            End If
        End If
    End Sub

    Private Sub StationStatusChanged(ByVal p As StationInfo)
        Dim row As DataGridViewRow = FindStationRow(p.UniqueID)

        If row IsNot Nothing Then
            ' Master and station status are refreshed; the IP address and IP-status cells are left
            ' as they were.
            UpdateTblRowFromStationMaster(row, p.StnMaster)
            UpdateTblRowFromStationStatus(row, p.StnStatus)
        End If
    End Sub

    Private Sub UpdateTblRowFromStationMaster(ByVal row As DataGridViewRow, ByVal p As StationInfo)
        ' Order matters: the master fills the user cell first, and for an offline station
        ' UpdateTblRowFromStationOffLine then overwrites it. For example, an offline station whose
        ' master has user name X ends up with a blank grey user cell, not X.
        UpdateTblRowFromStationMaster(row, p.StnMaster)
        UpdateListRowFromStationCCStatus(row, p)

        If p.IsOnLine Then
            UpdateTblRowFromStationStatus(row, p.StnStatus)
        Else
            UpdateTblRowFromStationOffLine(row)
        End If
    End Sub

    Private Sub UpdateTblRowFromStationMaster(ByVal row As DataGridViewRow, ByVal p As StationMaster)
        ' A station with no master data leaves the row's name, description, IP and user cells
        ' untouched.
        If p Is Nothing Then Exit Sub

        Me.SuspendLayout()

        ' The Tag holds the name as well, but lookups read the Name cell, not the Tag.
        row.Tag = p.Name

        row.Cells(StatusNameCol).Value = p.Name
        row.Cells(StatusDescriptionCol).Value = p.Description
        row.Cells(StatusIPAddressCol).Value = p.IPAddress
        ' An empty or whitespace-only user name shows a yellow No User Logged In cell instead of a
        ' blank.
        If String.IsNullOrWhiteSpace(p.UserName) Then
            SetCell(row.Cells(StatusUserCol), "No User Logged In", Color.Black, Color.Yellow)
        Else
            SetCell(row.Cells(StatusUserCol), p.UserName, Color.Black, Color.LimeGreen)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub UpdateListRowFromStationCCStatus(ByVal row As DataGridViewRow, ByVal p As StationInfo)
        Me.SuspendLayout()

        ' This writes the IP address from the StationInfo after the master's IPAddress was
        ' written, so this value is the one left in the cell.
        row.Cells(StatusIPAddressCol).Value = p.IPAddress
        If p.IsOnLine Then
            SetCell(row.Cells(StatusIPStatusCol), "Running", Color.Black, Color.LimeGreen)
        Else
            SetCell(row.Cells(StatusIPStatusCol), "Not Running", Color.White, Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub UpdateTblRowFromStationStatus(ByVal row As DataGridViewRow, ByVal p As StationStatus)
        Me.SuspendLayout()

        ' A missing status is replaced by a fresh StationStatus, so the cell shows whatever that
        ' object's IsRunning gives rather than failing on Nothing.
        If p Is Nothing Then p = New StationStatus

        If p.IsRunning Then
            SetCell(row.Cells(StatusStatusCol), "Running", Color.Black, Color.LimeGreen)
        Else
            SetCell(row.Cells(StatusStatusCol), "Not Running", Color.White, Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub UpdateTblRowFromStationOffLine(ByVal row As DataGridViewRow)
        Me.SuspendLayout()

        'station is not running, don't display User logged in or Station Running status
        SetCell(row.Cells(StatusUserCol), Nothing, Color.Black, Color.LightGray)
        ' Passing Nothing as text empties the cell while SetCell still applies the grey colours.
        SetCell(row.Cells(StatusStatusCol), Nothing, Color.Black, Color.LightGray)

        Me.ResumeLayout()
    End Sub

    Private Sub ReOrderStationView()
        Me.SuspendLayout()

        ' The setting is a comma-separated list of station names; empty entries from doubled or
        ' trailing commas are dropped.
        Dim stnOrder As New List(Of String)(App.Configuration.StationViewOrder.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))

        Dim insertIdx As Integer = 0
        ' Listed stations are moved to the top in list order. For the list B,,A the empty entry is
        ' dropped, B's row moves to index 0 and A's to index 1, and unlisted rows keep their
        ' relative order below. A listed name with no row is skipped without using up an index,
        ' and names are matched exactly, so a name written with a leading space finds no row.
        For Each stn As String In stnOrder
            Dim row As DataGridViewRow = FindStationRow(stn)
            If row IsNot Nothing Then
                dgvStationStatus.Rows.Remove(row)
                dgvStationStatus.Rows.Insert(insertIdx, row)
                insertIdx += 1
            End If
        Next

        dgvStationStatus.AutoResizeColumns()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Unlike FindStationRow, this compares trimmed text on both sides and returns an index, or -1
    ''' when no row matches. station must not be Nothing because it is trimmed.
    ''' </summary>
    Private Function FindRowIndx(ByVal station As String) As Integer
        For I = 0 To dgvStationStatus.Rows.Count - 1
            If dgvStationStatus.Rows(I).Cells(StatusNameCol).Value?.ToString.Trim = station.Trim Then
                Return I
            End If
        Next

        Return -1
    End Function

    Private Function FindStationRow(ByVal station As String) As DataGridViewRow
        For Each v As DataGridViewRow In dgvStationStatus.Rows
            ' Callers pass a station's UniqueID, but the match is against the Name cell, so a
            ' lookup only finds a row when UniqueID equals the Name written there. The compare is
            ' exact and case-sensitive; a row without a name counts as a blank name.
            If (v.Cells(StatusNameCol).Value?.ToString = station) Then Return v
        Next

        Return Nothing
    End Function

    Private Sub UpdateDBStateStatus(ByVal control As ToolStripStatusLabel, ByVal displayName As String, ByVal state As ServiceStatus.ServiceState)
        Me.SuspendLayout()
        ' Only Running gives the green label with no tooltip; every other state, Unknown included,
        ' shows red with a cannot-connect tooltip.
        If state = ServiceStatus.ServiceState.Running Then
            control.Text = displayName + ": Running"
            control.ForeColor = Color.Black
            control.BackColor = Color.LimeGreen
            control.ToolTipText = Nothing
            control.AutoToolTip = True
        Else
            control.Text = displayName + ": State Unknown"
            control.ForeColor = Color.White
            control.BackColor = Color.Red
            control.ToolTipText = "Can not connect to " & displayName & " at this time"
            control.AutoToolTip = False
        End If

        Me.ResumeLayout()
        ' Refresh repaints at once rather than waiting for the next paint cycle.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The text argument is the label prefix; ok picks green Running or red Not Running.
    ''' </summary>
    Private Sub UpdateBSStatus(ByVal control As ToolStripStatusLabel, ByVal text As String, ByVal ok As Boolean)
        Me.SuspendLayout()
        If ok Then
            control.Text = text & ": Running"
            control.ForeColor = Color.Black
            control.BackColor = Color.LimeGreen
            control.ToolTipText = Nothing
            control.AutoToolTip = True
        Else
            control.Text = text & ": Not Running"
            control.ForeColor = Color.White
            control.BackColor = Color.Red
            control.AutoToolTip = False
        End If

        Me.ResumeLayout()
        Me.Refresh()
    End Sub

    Protected Sub SaveWindowState()
        ' When minimized or maximized, Bounds does not hold the normal window size, so
        ' RestoreBounds is saved instead and the next start reopens at a usable size.
        If WindowState = FormWindowState.Normal Then
            App.Configuration.Bounds = Bounds
        Else
            App.Configuration.Bounds = RestoreBounds
        End If
        App.Configuration.WindowState = WindowState
        App.Configuration.KeepWindowOnTop = KeepWindowOnTop
        App.Configuration.MinimizeToSysTray = MinimizeToSysTray
        ' Write persists every setting assigned above in one step.
        App.Configuration.Write()
    End Sub

    Protected Sub RestoreWindowState()
        ' Empty bounds are skipped, so the designer's size and position stay in effect.
        If Not App.Configuration.Bounds.IsEmpty Then
            Bounds = App.Configuration.Bounds
        End If
        WindowState = App.Configuration.WindowState

        ' These go through the properties, not the fields, so the checkboxes and the tray manager
        ' are updated as well.
        KeepWindowOnTop = App.Configuration.KeepWindowOnTop
        MinimizeToSysTray = App.Configuration.MinimizeToSysTray
    End Sub

    ''' <summary>
    ''' Sets the text and then the colours; a Nothing text clears the cell.
    ''' </summary>
    Private Shared Sub SetCell(ByVal cell As DataGridViewCell, ByVal text As String, ByVal fg As Color, ByVal bg As Color)
        cell.Value = text
        SetCell(cell, fg, bg)
    End Sub

    Private Shared Sub SetCell(ByVal cell As DataGridViewCell, ByVal fg As Color, ByVal bg As Color)
        cell.Style.ForeColor = fg
        cell.Style.BackColor = bg
    End Sub

    Private Sub ButtonStartED_Click(sender As Object, e As EventArgs)
    End Sub


    Private Sub CoreWSClient_ConnectionStatusChanged(sender As Object, status As Boolean)
        If Me.InvokeRequired Then
            ' Marshals to the UI thread with the same sender and status, like StationChanged.
            Me.BeginInvoke(New CoreUIClientControl.ConnectionStatusChangedDelegate(AddressOf CoreWSClient_ConnectionStatusChanged), sender, status)
            Exit Sub
        End If

        UpdateBSStatus(tsslCoreServiceStatus, "Services", status)
        If status = True Then
            mnuToolsEditStations.Enabled = True

            ' Service states are replayed through ServiceStateChanged, which runs directly here
            ' because this code is already on the UI thread.
            Dim serviceStatuses = mCCClientCtrl.GetServiceStatuses
            If serviceStatuses IsNot Nothing Then
                For Each serviceStatus In serviceStatuses
                    ServiceStateChanged(serviceStatus)
                Next
            End If

            'get the initial list of stations and their status from the service
            Dim stnList = mCCClientCtrl.GetAllStations()
            For Each station In stnList
                Me.StationUpdated(station)
            Next
        Else
            'CCClient is disconnected
            mnuToolsEditStations.Enabled = False

            ' On disconnect every row is removed and both database labels go back to unknown until
            ' the next connection reloads them.
            dgvStationStatus.Rows.Clear()
            UpdateBSStatus(tsslCoreServiceStatus, "Services", False)

            UpdateDBStateStatus(tsslGalaxyTrackDBStatus, GalaxyTrackDBDisplayName, ServiceStatus.ServiceState.Unknown)
            UpdateDBStateStatus(tsslSage500DBStatus, Sage500DBDisplayName, ServiceStatus.ServiceState.Unknown)
        End If
    End Sub

    Private Sub dgvStationStatus_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvStationStatus.CellContentClick
    End Sub

    Private Sub dgvStationStatus_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvStationStatus.CellContentDoubleClick
        ' Column 2 is StatusIPAddressCol. The cell text must match the whole pattern: an octet of
        ' 256 fails, because 25[0-5] and 2[0-4][0-9] reject it and [01]?[0-9][0-9]? takes only 25,
        ' leaving 6 before the end anchor.
        If e.ColumnIndex = 2 Then
            Dim IpAddr As String = dgvStationStatus.CurrentCell.Value.ToString
            If Regex.IsMatch(IpAddr, "^" & IPAddressPattern & "$") Then
                ' Process.Start hands the https address to the shell, which opens it with the
                ' default handler.
                Process.Start("https://" & IpAddr)
            End If
        End If
    End Sub

End Class
