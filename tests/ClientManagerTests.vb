Imports System.Collections.Concurrent
Imports System.Threading
Imports GalaxyTrack.FenvoVia.Core
Imports RenleTro.Threading

''' <summary>
''' The connection managers of 003 (CoreClientControl, IMS.IMSCoreClientControl,
''' CoreReportingClientControl) against the hosted service. Sign-in meets the licence check, which
''' refuses; the wrappers run from behind it with a station row that already holds a token.
''' </summary>
<Collection("service")>
Public Class ClientManagerTests

    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    ''' <summary>
    ''' A sign-in never succeeds behind the licence, and the managers expose no token, so the test
    ''' leaves in their private fields what a successful sign-in would: its reply and the row's token.
    ''' </summary>
    Private Shared Sub HoldToken(manager As Object, replyField As String, tokenField As String, token As String)
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        manager.GetType().GetField(replyField, flags).SetValue(manager, New CoreAuthResponse With {.AuthToken = token})
        manager.GetType().GetField(tokenField, flags).SetValue(manager, token)
    End Sub

    Private Shared Function Base64(serial As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(serial))
    End Function

    <Fact>
    Public Sub StationManagerReportsTheLicenceRefusalThenSendsStatusAndLogsOffBehindIt()
        ' The station is found by its serial as sent (Base64); it has no licence, so sign-in refuses.
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, AuthToken) VALUES (@n, 'cm-tok-l1w')", "@n", Base64("CM-L1-SERIAL"))
        Dim manager As New CoreClientControl()
        Dim seen As New BlockingCollection(Of Object)
        AddHandler manager.ConnectionStatusChanged, Sub(s, isConnected) seen.Add(isConnected)
        AddHandler manager.AuthenticationChanged, Sub(s, auth) seen.Add(auth)
        Dim statuses As New BlockingCollection(Of String)
        Dim onStatus As GalaxyTrackCoreService.ClientStatusUpdatedDelegate = Sub(stn, status) statuses.Add(stn.Name & If(status.IsRunning, " running", ""))
        AddHandler GalaxyTrackCoreService.ClientStatusUpdate, onStatus
        manager.Restart("netTcp_Core", "CM-L1-SERIAL")
        manager.Start()
        Try
            Dim first As Object = Nothing, refusal As Object = Nothing
            Assert.True(seen.TryTake(first, 2000))
            Assert.Equal(False, first)
            ' The first attempt comes within the 5 s error interval, not the 60 s or 24 min ones.
            Assert.True(seen.TryTake(refusal, 8000))
            Assert.Equal(ErrorCode.InvalidLicense, DirectCast(refusal, CoreAuthResponse).ErrCode)
            Assert.True(SpinWait.SpinUntil(Function() manager.LastErrorCode = ErrorCode.InvalidLicense, 2000))
            Assert.False(manager.IsConnected)

            ' Behind the licence: the open channel with the row's token counts as connected, so
            ' a status change goes out on the worker thread.
            HoldToken(manager, "mAuth", "mAuthToken", "cm-tok-l1w")
            manager.SetStationStatus(True, True)
            Dim sent As String = Nothing
            Assert.True(statuses.TryTake(sent, 3000))
            Assert.Equal(Base64("CM-L1-SERIAL") & " running", sent)
        Finally
            ThreadManager.ShutdownThreads(5000, manager)
            RemoveHandler GalaxyTrackCoreService.ClientStatusUpdate, onStatus
        End Try
        ' Stopping logs the station off: the service clears its token.
        Assert.True(IsDBNull(Fx.Exec("GalaxyTrack", "SELECT AuthToken FROM StationMaster WHERE Name = @n", "@n", Base64("CM-L1-SERIAL"))))
    End Sub

    <Fact>
    Public Sub StationManagerWrappersCarryTheStationTokenAndRetryOnlyOnNotAuthorized()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, AuthToken) VALUES ('CM-L1-WRAP', 'cm-tok-l1')")
        Fx.Exec("GalaxyTrack", "INSERT INTO Users (UserName) VALUES ('CM-L1-Operator')")
        Dim manager As New CoreClientControl()
        manager.Restart("netTcp_Core", "CM-L1-WRAP")
        Dim users As UserListResponse = Nothing
        ' Signed out, the wrapper answers NotAuthorized itself.
        Assert.False(manager.GetUsers(users))
        Assert.Equal(ErrorCode.NotAuthorized, users.ErrCode)

        HoldToken(manager, "mAuth", "mAuthToken", "cm-tok-l1")
        Assert.True(manager.GetUsers(users))
        Assert.Contains(users.UserList, Function(u) u.UserName = "CM-L1-Operator")

        ' A withdrawn token is refused with another code: returned as is, with no new sign-in.
        Fx.Exec("GalaxyTrack", "UPDATE StationMaster SET AuthToken = NULL WHERE Name = 'CM-L1-WRAP'")
        Assert.False(manager.GetUsers(users))
        Assert.NotEqual(ErrorCode.NotAuthorized, users.ErrCode)
        Assert.Equal(ErrorCode.Success, manager.LastErrorCode)
    End Sub

    <Fact>
    Public Sub IMSManagerReportsTheLicenceRefusalThenSendsStatusAndLogsOffBehindIt()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, IMSAuthToken) VALUES (@n, 'cm-tok-l2w')", "@n", Base64("CM-L2-SERIAL"))
        Dim manager As New IMS.IMSCoreClientControl()
        Dim seen As New BlockingCollection(Of Object)
        AddHandler manager.ConnectionStatusChanged, Sub(s, isConnected) seen.Add(isConnected)
        AddHandler manager.AuthenticationChanged, Sub(s, auth) seen.Add(auth)
        Dim statuses As New BlockingCollection(Of String)
        Dim onStatus As GalaxyTrackCoreService.ClientStatusUpdatedDelegate = Sub(stn, status) statuses.Add(stn.Name & If(status.IsRunning, " running", ""))
        AddHandler GalaxyTrackCoreService.ClientStatusUpdate, onStatus
        manager.Restart("netTcp_CoreIMS", "CM-L2-SERIAL")
        manager.Start()
        Try
            Dim first As Object = Nothing, refusal As Object = Nothing
            Assert.True(seen.TryTake(first, 2000))
            Assert.Equal(False, first)
            Assert.True(seen.TryTake(refusal, 8000))
            Assert.Equal(ErrorCode.MachineCodeError, DirectCast(refusal, CoreAuthResponse).ErrCode)
            Assert.True(SpinWait.SpinUntil(Function() manager.LastErrorCode = ErrorCode.MachineCodeError, 2000))
            Assert.False(manager.IsConnected)

            HoldToken(manager, "_LoggedIn", "_LoggedInToken", "cm-tok-l2w")
            manager.SetStationStatus(True, True)
            Dim sent As String = Nothing
            Assert.True(statuses.TryTake(sent, 3000))
            Assert.Equal(Base64("CM-L2-SERIAL") & " running", sent)
        Finally
            ThreadManager.ShutdownThreads(5000, manager)
            RemoveHandler GalaxyTrackCoreService.ClientStatusUpdate, onStatus
        End Try
        Assert.True(IsDBNull(Fx.Exec("GalaxyTrack", "SELECT IMSAuthToken FROM StationMaster WHERE Name = @n", "@n", Base64("CM-L2-SERIAL"))))
    End Sub

    <Fact>
    Public Sub IMSManagerWrappersCarryTheStationTokenAndRetryOnlyOnNotAuthorized()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, IMSAuthToken) VALUES ('CM-L2-WRAP', 'cm-tok-l2')")
        Dim manager As New IMS.IMSCoreClientControl()
        manager.Restart("netTcp_CoreIMS", "CM-L2-WRAP")
        Dim item As IMS.ItemMasterResponse = Nothing
        Assert.False(manager.ReadItemMaster("CM-L2-ITEM", item))
        Assert.Equal(ErrorCode.NotAuthorized, item.ErrCode)

        HoldToken(manager, "_LoggedIn", "_LoggedInToken", "cm-tok-l2")
        Dim created As CoreResponse = Nothing
        Assert.True(manager.CreateItemMaster(New IMS.ItemMaster("CM-L2-ITEM", "Widget", "Vendor A"), created))
        Assert.True(manager.ReadItemMaster("CM-L2-ITEM", item))
        Assert.Equal("Widget", item.Item.Description)

        Fx.Exec("GalaxyTrack", "UPDATE StationMaster SET IMSAuthToken = NULL WHERE Name = 'CM-L2-WRAP'")
        Assert.False(manager.ReadItemMaster("CM-L2-ITEM", item))
        Assert.NotEqual(ErrorCode.NotAuthorized, item.ErrCode)
        Assert.Equal(ErrorCode.Success, manager.LastErrorCode)
    End Sub

    <Fact>
    Public Sub ReportCallsGoToTheEndpointGivenToRestart()
        Fx.Exec("GalaxyTrack", "INSERT INTO UserActivity (ActivityTime, ActType, StationName, SalesOrder, Data) VALUES (@t, 'Pick', 'CM-L3-STN', 'CM-SO-L3', 'cm-l3')", "@t", #6/2/2031 9:00:00 AM#)
        Dim reports As New CoreReportingClientControl("no-such-endpoint")
        Dim carts As CartListResponse = Nothing
        ' Nothing is caught: a failing call reaches the caller.
        Assert.Throws(Of InvalidOperationException)(Sub() reports.GetCartList(carts))

        reports.Restart("netTcp_CoreReporting")
        Assert.True(reports.GetCartList(carts))
        Dim activity As UserActivityListResponse = Nothing
        Assert.True(reports.GetUserActivityBySalesOrderNumber("CM-SO-L3", activity))
        Assert.Equal("cm-l3", Assert.Single(activity.ActivityList).Data)
    End Sub

End Class
