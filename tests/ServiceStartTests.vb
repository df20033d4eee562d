Imports System.ServiceModel
Imports GalaxyTrack.FenvoVia.Core

<Collection("service")>
Public Class ServiceStartTests

    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub


    Private Class UiEvents
        Implements ICoreUIServiceEvents
        Public ReadOnly States As New Concurrent.BlockingCollection(Of ServiceStatus)
        Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUIServiceEvents.StationChanged
        End Sub
        Public Sub ServiceStateChanged(DBStatus As ServiceStatus) Implements ICoreUIServiceEvents.ServiceStateChanged
            States.Add(DBStatus)
        End Sub
    End Class

    <Fact>
    Public Sub StartedServiceAnswersOnAllFourEndpoints()
        Dim ui As New CoreUIClient(New InstanceContext(New UiEvents()), "netTcp_CoreUI")
        Assert.Equal(GetType(SvcMain).Assembly.GetName().Version.ToString(), ui.GetVersion())
        Assert.Equal(2, ui.GetServiceStatuses().Count)
        ' Closing a duplex net.tcp channel waits out its timeout on Mono 6.8, so it is aborted.
        ui.Abort()
        Using station As New CoreClient("netTcp_Core")
            Assert.False(String.IsNullOrEmpty(station.GetVersion()))
        End Using
        Using ims As New IMS.IMSCoreClient("netTcp_CoreIMS")
            Assert.False(String.IsNullOrEmpty(ims.GetVersion()))
        End Using
        Using reports As New CoreReportingClient("netTcp_CoreReporting")
            Assert.False(reports.GetCartList().IsError)
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseStateChangeReachesSubscribedControlPanel()
        Dim events As New UiEvents()
        Dim ui As New CoreUIClient(New InstanceContext(events), "netTcp_CoreUI")
        Try
            ui.Subscribe()
            ui.GetUserList()
            Dim port = App.Configuration.SQLServerPort
            Try
                App.Configuration.SQLServerPort = 1
                ui.GetUserList()
            Finally
                App.Configuration.SQLServerPort = port
            End Try
            Dim lost As ServiceStatus = Nothing
            Assert.True(events.States.TryTake(lost, 10000))
            Assert.Equal(ServiceStatus.ServiceState.NotConnected, lost.State)
            ui.GetUserList()
            Dim back As ServiceStatus = Nothing
            Assert.True(events.States.TryTake(back, 10000))
            Assert.Equal(ServiceStatus.ServiceState.Connected, back.State)
            ui.Unsubscribe()
        Finally
            ui.Abort()
        End Try
    End Sub

    <Fact>
    Public Sub StationSignInRefusesEvenAStationWithALicenceKey()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, LicenseKey) VALUES (@name, @key)", "@name", "PACK-LIC", "@key", "ANY-KEY")
        Dim user As UserRecord = Nothing
        Using station As New CoreClient("netTcp_Core")
            Dim reply = station.AuthenticateStation("PACK-LIC", user)
            Assert.Equal(ErrorCode.KeyMismatch, reply.ErrCode)
            Assert.Null(reply.AuthToken)
        End Using
        Using ims As New IMS.IMSCoreClient("netTcp_CoreIMS")
            Assert.True(ims.AuthenticateStation("PACK-LIC", user).IsError)
        End Using
    End Sub

End Class
