Imports System.Collections.Concurrent
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports DB = GalaxyTrack.FenvoVia.CoreUI.DBManager

''' <summary>
''' The control panel's jobs as it runs them: through DBManager (and, for the main window,
''' CoreUIClientControl) to the hosted UI service and the SQL stand-in.
''' </summary>
<Collection("service")>
Public Class ControlPanelTests

    ''' <summary>The key frmEditUser hashes a saved PIN with and LoginForm1 hashes the typed one with.</summary>
    Private Const PinHashKey As String = "YOUR_PIN_HASH_KEY"

    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    ''' <summary>
    ''' Runs a call of the control panel the way these tests can rely on under Mono 6.8:
    ''' on a thread of its own, because Mono opens a client's channel factory inside a
    ''' TransactionScope that it never ends, so the calling thread keeps an ambient transaction (on a
    ''' pool thread the in-process service could later run its SQL in it and keep the stand-in's
    ''' databases locked); and a moment after the previous call, because Mono's net.tcp listener
    ''' starts waiting for the next connection about 100 ms after accepting one and can miss a
    ''' connection that arrives just then (it checks its queue before it registers its wait).
    ''' An exception in the call is thrown again on the test's thread.
    ''' </summary>
    Private Shared Function Ui(Of T)(action As Func(Of T)) As T
        Dim result As T
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Threading.Thread.Sleep(250)
                                           Try
                                               result = action()
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                       End Sub)
        th.Start()
        th.Join()
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

    Private Class ClientControl
        Inherits CoreUIClientControl
        Public ReadOnly Connected As New Threading.ManualResetEventSlim(False)
        Public Sub New()
            MyBase.New(GalaxyTrack.FenvoVia.CoreUI.App.Configuration.CoreEndpointName)
            AddHandler ConnectionStatusChanged, Sub(s, up) If up Then Connected.Set()
        End Sub
    End Class

    <Fact>
    Public Sub MainWindowConnectsAndShowsDatabaseStatusAndStations()
        Dim added As New BlockingCollection(Of StationInfo)
        Dim onStation As StationChangedDelegate = Sub(e, p) If e = StationEventType.Added Then added.Add(p)
        AddHandler CoreUICallbackHandler.StationEvent, onStation
        Dim ctrl As New ClientControl()
        Try
            ctrl.Start()
            Assert.True(ctrl.Connected.Wait(20000))
            ' frmMain matches these two names to its status labels.
            Assert.Equal({"GalaxyTrack DB", "Sage500 DB"}, ctrl.GetServiceStatuses().Select(Function(s) s.ServiceName))
            Fx.Exec("GalaxyTrack", "INSERT INTO STATION (StationName, Description, DNSName) VALUES (@n, 'Main window', '10.1.1.1')", "@n", "CP-MAIN")
            ctrl.UpdateStationList()
            Dim p As StationInfo = Nothing
            Do
                Assert.True(added.TryTake(p, 10000))
            Loop Until p.Name = "CP-MAIN"
            Assert.Contains(ctrl.GetAllStations(), Function(s) s.Name = "CP-MAIN" AndAlso s.IPAddress = "10.1.1.1")
        Finally
            RemoveHandler CoreUICallbackHandler.StationEvent, onStation
            ' frmMain's shutdown: the worker unsubscribes and closes its duplex client in time.
            ThreadManager.ShutdownThreads(5000, ctrl)
        End Try
        Assert.False(ctrl.IsConnected)
    End Sub

    <Fact>
    Public Sub LoginPicksTheLastOperatorAndTakesOnlyTheirSavedPin()
        Dim saved = Security.EncryptStringHMACSHA256AsBase64("4711", PinHashKey)
        Assert.True(Ui(Function() DB.AddUser(New UserRecord With {.UserName = "CP-LOGIN", .UserPin = saved, .Active = True})))
        Dim users = Ui(Function() DB.GetUserList())
        ' The login dialog as LoginControl.LogInUser opens it, on a window of the test's display.
        Using login As New GalaxyTrack.FenvoVia.CoreUI.LoginForm1("CP-LOGIN")
            login.SetUserList(users)
            login.Show()
            Assert.Equal("CP-LOGIN", login.SelectedUser.UserName)
            Dim pin = login.Controls.Find("txtPassword", True).Single()
            Dim ok = CType(login.Controls.Find("btnOK", True).Single(), Windows.Forms.Button)
            pin.Text = "4712"
            ok.PerformClick()
            Assert.NotEqual(Windows.Forms.DialogResult.OK, login.DialogResult)
            pin.Text = "4711"
            ok.PerformClick()
            Assert.Equal(Windows.Forms.DialogResult.OK, login.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub InactivityMonitorKeepsAnOperatorWhoJustLoggedIn()
        Dim loggedOut As New Threading.ManualResetEventSlim(False)
        Dim monitor As New GalaxyTrack.FenvoVia.CoreUI.LoginControl(New TimeSpan(0, 10, 0))
        AddHandler monitor.Inactivity, Sub(s) loggedOut.Set()
        monitor.Start()
        Try
            ' LogInUser records activity first; setting the timeout wakes the monitor to check at once.
            monitor.ActivityOccured()
            monitor.ActivityTimeout = New TimeSpan(0, 10, 0)
            Assert.False(loggedOut.Wait(1500))
            Assert.True(monitor.IsActive)
        Finally
            ThreadManager.ShutdownThreads(3000, monitor)
        End Try
    End Sub

    <Fact>
    Public Sub OperatorsAreAddedEditedAndDeleted()
        Assert.True(Ui(Function() DB.AddUser(New UserRecord With {.UserName = "CP-OPER", .UserPin = "x", .Active = True, .AdminLevel = 0})))
        Dim user = Ui(Function() DB.GetUserList()).Single(Function(u) u.UserName = "CP-OPER")
        user.AdminLevel = 1
        user.Active = False
        Assert.True(Ui(Function() DB.UpdateUser(user)))
        Dim edited = Ui(Function() DB.GetUserList()).Single(Function(u) u.UserName = "CP-OPER")
        Assert.Equal(1, edited.AdminLevel)
        Assert.False(edited.Active)
        Assert.True(Ui(Function() DB.DeleteUser(edited)))
        Assert.DoesNotContain(Ui(Function() DB.GetUserList()), Function(u) u.UserName = "CP-OPER")
        ' Another edit or delete of the removed operator changes no row.
        Assert.False(Ui(Function() DB.UpdateUser(edited)))
        Assert.False(Ui(Function() DB.DeleteUser(edited)))
    End Sub

    <Fact>
    Public Sub StationsAreAddedEditedAndDeleted()
        Dim stn As New StationMaster With {.Name = "CP-STN", .Description = "Added", .IPAddress = "10.1.1.2", .ActivationKey = "QXBwfFNpZw==", .LicenseKey = "TElD"}
        ' The edit window takes a description of several words.
        Using form As New GalaxyTrack.FenvoVia.CoreUI.frmEditStation(New StationMaster With {.Name = "CP-STN", .Description = "Packing line 2", .IPAddress = "10.1.1.2", .ActivationKey = "QXBwfFNpZw==", .LicenseKey = "TElD"}, New List(Of StationMaster))
            form.Show()
            Assert.True(form.Controls.Find("btnOK", True).Single().Enabled)
        End Using
        Assert.True(Ui(Function() DB.AddStation(stn, 0)))
        Dim listed = Ui(Function() DB.GetStationList()).Single(Function(s) s.Name = "CP-STN")
        Assert.Equal({"Added", "10.1.1.2", "QXBwfFNpZw==", "TElD"}, {listed.Description, listed.IPAddress, listed.ActivationKey, listed.LicenseKey})
        stn.Description = "Edited"
        Assert.True(Ui(Function() DB.UpdateStation(stn)))
        Assert.Equal("Edited", Ui(Function() DB.GetStationList()).Single(Function(s) s.Name = "CP-STN").Description)
        Assert.True(Ui(Function() DB.DeleteStation("CP-STN")))
        Assert.DoesNotContain(Ui(Function() DB.GetStationList()), Function(s) s.Name = "CP-STN")
        Assert.False(Ui(Function() DB.UpdateStation(stn)))
        Assert.False(Ui(Function() DB.DeleteStation("CP-STN")))
    End Sub

    Private Sub AddSageOrder(soKey As Integer, tranNo As String, status As Integer, priority As Integer)
        Fx.Exec("Sage500", "INSERT INTO tsoSalesOrder (SOKey, TranNo, Status, CustKey, DfltShipPriority) VALUES (@k, @t, @s, @k, @p)", "@k", soKey, "@t", tranNo, "@s", status, "@p", priority)
        Fx.Exec("Sage500", "INSERT INTO tarCustomer (CustKey, CustID, CustName) VALUES (@k, @id, 'Order Customer')", "@k", soKey, "@id", "C" & soKey)
        Fx.Exec("Sage500", "INSERT INTO tsoSOLine (SOLineKey, SOKey, SOLineNo) VALUES (@k, @k, 1)", "@k", soKey)
        Fx.Exec("Sage500", "INSERT INTO tsoSOLineDist (SOLineDistKey, SOLineKey, QtyOrd) VALUES (@k, @k, 3)", "@k", soKey)
    End Sub

    <Fact>
    Public Sub MaintainOrdersFindsAnOpenSageOrderOnly()
        AddSageOrder(940101, "0000940101", 1, 1)
        AddSageOrder(940102, "0000940102", 4, 1)
        Dim found = Ui(Function() DB.GetSalesOrder("0000940101"))
        Assert.False(found.IsError, found.ErrMsg)
        Assert.Equal(940101, found.SageSalesOrder.SalesOrder.SOKey)
        Assert.Equal("Order Customer", found.SageSalesOrder.SalesOrder.CustName)
        Assert.Equal(3D, found.SageSalesOrder.ItemList.Single().QtyOrd)
        Assert.Equal(ErrorCode.SalesOrderNotOpen, Ui(Function() DB.GetSalesOrder("0000940102")).ErrCode)
        Assert.Equal(ErrorCode.SalesOrderNotFound, Ui(Function() DB.GetSalesOrder("0000940199")).ErrCode)
    End Sub

    <Fact>
    Public Sub OrderResetReportsFailureAndRecordsNoActivityWhileItsDeleteIsHidden()
        Dim user As New UserRecord With {.UserID = 1, .UserName = "CP-RESET"}
        ' DeleteSalesOrderRecord's statement is StringTable.GetString(82480), which decodes to nothing.
        Assert.False(Ui(Function() DB.DeleteSalesOrder(940201, "940201", user)))
        Assert.Equal(0L, CLng(Fx.Exec("GalaxyTrack", "SELECT COUNT(*) FROM UserActivity WHERE Data = '940201'")))
    End Sub

    <Fact>
    Public Sub OpenSalesOrdersAreFilteredByShipPriorityBeforeTheGalaxyTrackLookup()
        AddSageOrder(940301, "0000940301", 1, CInt(SageShipPriority.RFU4))
        ' No open order has priority 5: the filter leaves nothing to look up.
        Dim none = Ui(Function() DB.GetOpenSalesOrders(SageShipPriority.RFU5, SalesOrderStatus.Open))
        Assert.False(none.IsError, none.ErrMsg)
        Assert.Empty(none.SalesOrders)
        ' The order of priority 4 reaches LoadSalesOrder, whose statement is StringTable.GetString(78772).
        Assert.Equal(ErrorCode.DatabaseFailure, Ui(Function() DB.GetOpenSalesOrders(SageShipPriority.RFU4, SalesOrderStatus.Open)).ErrCode)
    End Sub

    <Fact>
    Public Sub CustomerEmailsAreAddedEditedAndDeletedForASageCustomer()
        Fx.Exec("Sage500", "INSERT INTO AR_Customer (CustID, CustName) VALUES ('CP-CUST', 'Email Customer')")
        Dim cust = Ui(Function() DB.GetActiveSageCustomerList()).Single(Function(c) c.CustID = "CP-CUST")
        ' The edit window's lookup shows the picked customer's ID, which is what it saves, and fills in
        ' the name; cleared, it blanks the name.
        Dim shown = Ui(Function()
                           Using form As New GalaxyTrack.FenvoVia.CoreUI.frmEditEmailCustomer(Nothing, New List(Of String))
                               form.Show()
                               Dim lookup = DirectCast(form.Controls.Find("lueCustomerID", True).Single(), System.Windows.Forms.ComboBox)
                               Dim name = form.Controls.Find("txtCustomerName", True).Single()
                               lookup.SelectedIndex = lookup.Items.Cast(Of SageCustomer)().ToList().FindIndex(Function(c) c.CustID = "CP-CUST")
                               Dim picked = {lookup.Text, name.Text}
                               lookup.SelectedIndex = -1
                               Return picked.Concat({name.Text}).ToArray()
                           End Using
                       End Function)
        Assert.Equal({"CP-CUST", "Email Customer", ""}, shown)
        Dim rec As New CustomerEmailRecord("reply@example.com", "Shipped", "Body") With {.CustID = cust.CustID, .CustName = cust.CustName, .EmailAddresses = "a@example.com"}
        Assert.True(Ui(Function() DB.AddCustomerEmail(rec)))
        rec.EmailAddresses = "b@example.com;c@example.com"
        Assert.True(Ui(Function() DB.UpdateCustomerEmail(rec)))
        Dim listed = Ui(Function() DB.GetAllCustomerEmail()).Where(Function(r) r.CustID = "CP-CUST").ToList()
        Assert.Equal({"b@example.com;c@example.com"}, listed.Select(Function(r) r.EmailAddresses))
        Assert.Equal("Email Customer", listed(0).CustName)
        Assert.True(Ui(Function() DB.DeleteCustomerEmail(rec)))
        Assert.DoesNotContain(Ui(Function() DB.GetAllCustomerEmail()), Function(r) r.CustID = "CP-CUST")
        Assert.False(Ui(Function() DB.UpdateCustomerEmail(rec)))
    End Sub

    <Fact>
    Public Sub SmtpSettingsAreSavedByTheServiceAndReadBack()
        Dim before = Ui(Function() DB.GetSMTPServerSettings())
        Assert.False(before.IsError, before.ErrMsg)
        Try
            Assert.True(Ui(Function() DB.UpdateSMTPServerSettings(New SMTPInfo("127.0.0.9", 2525, "mailer", "s3cret"))))
            Dim after = Ui(Function() DB.GetSMTPServerSettings()).Info
            Assert.Equal({"127.0.0.9", "2525", "mailer", "s3cret"}, {after.SMTPServer, CStr(after.SMTPPort), after.SMTPUserName, after.SMTPPassword})
        Finally
            Ui(Function() DB.UpdateSMTPServerSettings(before.Info))
        End Try
    End Sub

End Class
