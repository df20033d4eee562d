Imports System.Diagnostics
Imports System.ServiceModel
Imports GalaxyTrack.FenvoVia.Core

<Collection("service")>
Public Class ManagerTests

    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    Private Class StationEvents
        Implements ICoreUIServiceEvents
        Public ReadOnly Changes As New Concurrent.BlockingCollection(Of KeyValuePair(Of StationEventType, StationInfo))
        Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUIServiceEvents.StationChanged
            Changes.Add(New KeyValuePair(Of StationEventType, StationInfo)(EventType, StnInfo))
        End Sub
        Public Sub ServiceStateChanged(DBStatus As ServiceStatus) Implements ICoreUIServiceEvents.ServiceStateChanged
        End Sub

        Public Function NextFor(name As String) As StationEventType
            Dim change As KeyValuePair(Of StationEventType, StationInfo) = Nothing
            Do
                Assert.True(Changes.TryTake(change, 10000), "no station change for " & name)
            Loop Until change.Value.StnMaster.Name = name
            Return change.Key
        End Function
    End Class

    <Fact>
    Public Sub StationSignInAndLogOffReachSubscribedControlPanel()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, AuthToken) VALUES ('PACK-S3', 'tok-s3')")
        Dim events As New StationEvents()
        Dim ui As New CoreUIClient(New InstanceContext(events), "netTcp_CoreUI")
        Try
            ui.Subscribe()
            Using station As New CoreClient("netTcp_Core")
                Assert.False(station.LogActivity("tok-s3", New UserActivity(UserActivity.ActivityType.LogIn, 5)).IsError)
                Assert.Equal(StationEventType.ConnStarted, events.NextFor("PACK-S3"))
                station.StationLogOff("tok-s3")
                Assert.Equal(StationEventType.ConnStopped, events.NextFor("PACK-S3"))
            End Using
            ui.Unsubscribe()
        Finally
            ui.Abort()
        End Try
    End Sub

    ''' <summary>The IMS service's SendEmailAlert records the alerts that the EmailManager sends.</summary>
    <Fact>
    Public Sub EmailAlertsAreSentAndTheirOutcomeRecorded()
        Dim port = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        port.Start()
        Dim smtpPort = CType(port.LocalEndpoint, Net.IPEndPoint).Port
        port.Stop()
        Dim smtp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & smtpPort) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            Threading.Thread.Sleep(1500)
            App.Configuration.SMTPServer = "127.0.0.1"
            App.Configuration.SMTPPort = smtpPort
            Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, IMSAuthToken) VALUES ('IMS-S4', 'ims-s4')")
            Fx.Exec("GalaxyTrack", "INSERT INTO AlertEmail (AlertType, EmailAddresses, ReplyToEmailAddress) VALUES (1, 'ops@example.test', 'gt@example.test')")
            Using ims As New IMS.IMSCoreClient("netTcp_CoreIMS")
                Dim shipmentError As New EmailAlertObservation(EmailAlertObservation.EmailAlertType.ShipmentError, "Shipment 42 failed", "Posting failed.")
                Assert.False(ims.SendEmailAlert("ims-s4", shipmentError).IsError)
                Dim noRecipients As New EmailAlertObservation(EmailAlertObservation.EmailAlertType.BackOrderItemReceived, "Item back", "In stock.")
                Assert.False(ims.SendEmailAlert("ims-s4", noRecipients).IsError)
            End Using
            Dim sw = Stopwatch.StartNew()
            Do While CInt(Fx.Exec("GalaxyTrack", "SELECT COUNT(*) FROM EmailAlert WHERE ProcessTime IS NULL")) > 0 AndAlso sw.ElapsedMilliseconds < 20000
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(0, CInt(Fx.Exec("GalaxyTrack", "SELECT ErrorCode FROM EmailAlert WHERE EmailSubject = 'Shipment 42 failed'")))
            Assert.NotEqual(0, CInt(Fx.Exec("GalaxyTrack", "SELECT ErrorCode FROM EmailAlert WHERE EmailSubject = 'Item back'")))
            Assert.Contains("alert type", CStr(Fx.Exec("GalaxyTrack", "SELECT ErrorMsg FROM EmailAlert WHERE EmailSubject = 'Item back'")))
        Finally
            smtp.Kill()
        End Try
        Assert.Contains("Subject: Shipment 42 failed", smtp.StandardOutput.ReadToEnd())
    End Sub

End Class
