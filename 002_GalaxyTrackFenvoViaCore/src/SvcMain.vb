' Runs as a Windows service that starts a SystemManager worker thread and then hosts four WCF
' services, three of which also answer UDP discovery probes. The constructor makes sure the event
' log source exists. OnStart sets up logging, starts the manager, and builds and opens the hosts
' in that order. OnStop closes the hosts and then shuts the manager thread down. If any host fails
' to open, every host is aborted and the manager is stopped before the error is rethrown.
Imports RenleTro.Logger
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Discovery



<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class SvcMain
    Inherits System.ServiceProcess.ServiceBase

    Public Const EVENTLOGGER_SOURCE As String = "FenvoVia.Core"
    Public Const EVENTLOGGER_LOGNAME As String = "GalaxyTrack"

    Protected mSysMgr As SystemManager
    Protected mCoreHost As System.ServiceModel.ServiceHost
    Protected mCoreIMSHost As System.ServiceModel.ServiceHost
    Protected mCoreUIHost As System.ServiceModel.ServiceHost
    Protected mCoreReporting As System.ServiceModel.ServiceHost

    Private components As System.ComponentModel.IContainer


    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        ' The component's EventLog is pointed at the log and source before the source check, so it
        ' writes to the same pair that is registered below. Creating a source needs administrative
        ' rights, so the first run must have them.
        EventLog.Log = EVENTLOGGER_LOGNAME
        EventLog.Source = EVENTLOGGER_SOURCE

        If Not System.Diagnostics.EventLog.SourceExists(EVENTLOGGER_SOURCE) Then
            System.Diagnostics.EventLog.CreateEventSource(EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME)
        End If
        ' Raises the log's size cap to at least 10240 KB but never lowers a larger cap already
        ' set.
        If EventLog.MaximumKilobytes < 10240 Then EventLog.MaximumKilobytes = 10240
        'NOTE: This event log or source must not exist under a different log
    End Sub

    ' The main entry point for the process
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New SvcMain})
    End Sub

    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "GTCoreService"
    End Sub

    'Clean up any resources being used.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                    mCoreHost.Close()
                    mCoreUIHost.Close()
                End If
            End If
        Finally
            ' Runs from Finally so the base class is disposed even when closing a host throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Start the Service
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Clearing first means a second start in the same process does not register a duplicate
        ' event log logger.
        Call AppLogger.Clear()
        Call AppLogger.Add(New WindowsEventLogLogger(LogLevel.Debug, EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME))
        Call AppLogger.LogMsgUncond(LogLevel.Info, "{0} Ver {1}", My.Application.Info.Title, My.Application.Info.Version.ToString)

        ' The manager starts before any host opens. Until its thread creates the station manager,
        ' SystemManager's shared queries return an empty list or False.
        mSysMgr = New SystemManager

        mSysMgr.Start()

        ' used by Service Discovery
        mCoreHost = New System.ServiceModel.ServiceHost(GetType(GalaxyTrackCoreService))

        mCoreIMSHost = New System.ServiceModel.ServiceHost(GetType(GalaxyTrackCoreIMSService))

        mCoreUIHost = New System.ServiceModel.ServiceHost(GetType(GalaxyTrackCoreUIService))

        mCoreReporting = New System.ServiceModel.ServiceHost(GetType(GalaxyTrackCoreReporting))

        'Add discovery to the services.
        mCoreHost.Description.Behaviors.Add(New ServiceDiscoveryBehavior())
        ' The discovery behavior plus a UDP discovery endpoint lets clients find this host through
        ' WS-Discovery multicast. The UI host gets neither, so its clients must know its address.
        mCoreHost.AddServiceEndpoint(New UdpDiscoveryEndpoint)

        mCoreIMSHost.Description.Behaviors.Add(New ServiceDiscoveryBehavior())
        mCoreIMSHost.AddServiceEndpoint(New UdpDiscoveryEndpoint)

        mCoreReporting.Description.Behaviors.Add(New ServiceDiscoveryBehavior())
        mCoreReporting.AddServiceEndpoint(New UdpDiscoveryEndpoint)

        ' Abort is called on all four hosts, including any not yet opened. The exception is
        ' rethrown so the service control manager records the start as failed.
        Try
            mCoreHost.Open()
            mCoreIMSHost.Open()
            mCoreUIHost.Open()
            mCoreReporting.Open()
        Catch
            mCoreHost.Abort()
            mCoreIMSHost.Abort()
            mCoreUIHost.Abort()
            mCoreReporting.Abort()
            RenleTro.Threading.ThreadManager.ShutdownThreads(10000, mSysMgr)
            Throw
        End Try
    End Sub

    ' Stop this service
    Protected Overrides Sub OnStop()
        ' Logs the same title and version line as OnStart, marking the stop in the event log.
        Call AppLogger.LogMsgUncond(LogLevel.Info, "{0} Ver {1}", My.Application.Info.Title, My.Application.Info.Version.ToString)
        mCoreHost.Close()
        mCoreIMSHost.Close()
        mCoreUIHost.Close()
        mCoreReporting.Close()
        RenleTro.Threading.ThreadManager.ShutdownThreads(10000, mSysMgr)
    End Sub

End Class
