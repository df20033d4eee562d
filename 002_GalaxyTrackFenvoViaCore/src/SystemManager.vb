' Runs as a ThreadManager thread that coordinates the core's subsystems. On the thread,
' InitManager tests the two database connections and starts an email manager and a station
' manager. The thread then blocks until the shutdown event is set, and ShutdownManager stops both
' children. Station and database state is exposed through shared members and shared events, so
' service classes can query and subscribe without holding the instance. The shared fields are
' filled only once ThreadMain has run InitManager; calls made earlier get empty or default
' results.
Imports RenleTro
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility

Public Class SystemManager
    Inherits ThreadManager


#Region "Constants"

    Protected Const WakeUpInterval_ms As Integer = 5000
    Private Const GalaxyTrackDbName As String = "GalaxyTrack DB"
    Private Const Sage500DbName As String = "Sage500 DB"


#End Region


#Region "Variable Declarations"

    Protected Shared mStnMgr As StationManager
    Protected Shared mEmailMgr As EmailManager

#End Region

#Region "Shared Events"

    ' Monitor the status of the DB Connections and report
    Public Shared Event DatabaseConnectionStateChanged As ServiceStateChangedDelegate

    '=========================================
    'Station Changed Event to notify the UI
    '=========================================
    Public Shared Event StationChanged As StationChangedDelegate


#End Region


#Region "Class Variables"

    Private mRunState As RunState = RunState.Startup
    Private mPrevRunState As RunState = RunState.Startup
    Private mStateRequest As StateChangeRequest = Nothing
    Private mLastError As EventError = Nothing
    Private mEventQueue As BlockingQueue(Of SysEvent)
    ''' <summary>
    ''' Both statuses start as Unknown and change only when CheckServiceStatus receives a status
    ''' carrying the matching name.
    ''' </summary>
    Private Shared mGalaxyTrackDbStatus As New ServiceStatus(GalaxyTrackDbName, ServiceStatus.ServiceState.Unknown, "")
    Private Shared mSage500DbStatus As New ServiceStatus(Sage500DbName, ServiceStatus.ServiceState.Unknown, "")

#End Region

#Region "Main Thread"

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "GalaxyTrackManager"
        End Get
    End Property
    Protected Overrides Sub ThreadMain()
        Call InitManager()
        Dim waitHandles() As System.Threading.WaitHandle = New System.Threading.WaitHandle() {ShutdownEvent}
        ' WaitAny on the single shutdown handle blocks until it is signaled, and the zero-timeout
        ' WaitOne then ends the loop, so the thread sleeps instead of polling.
        Do Until ShutdownEvent.WaitOne(0, False)
            System.Threading.WaitHandle.WaitAny(waitHandles)
        Loop
        Call ShutdownManager()
    End Sub

#End Region

#Region "Manager Initialization"
    Protected Sub InitManager()
        AppLogger.LogMsgUncond(LogLevel.Info, "")
        ' The handler is attached before the connection tests so the status they report reaches
        ' CheckServiceStatus and the shared status fields.
        AddHandler GalaxyTrackCoreService.DBConnectionStateChange, AddressOf CheckServiceStatus
        GalaxyTrackCoreService.TestConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
        GalaxyTrackCoreService.TestConnection(GlobalFunctions.GetSage500ConnectionString())

        mEmailMgr = New EmailManager
        mEmailMgr.Start()

        mStnMgr = New StationManager()
        ' Subscribing before Start ensures station changes raised by the station manager's thread
        ' are forwarded from the beginning.
        AddHandler mStnMgr.StationChanged, AddressOf mStnMgr_StationChanged
        mStnMgr.Start()

        mStnMgr.UpdateStationList()

    End Sub


    ''' <summary>
    ''' Matching is by exact name against the two database name constants. A status with any other
    ''' name is not stored but is still forwarded through DatabaseConnectionStateChanged.
    ''' </summary>
    Private Sub CheckServiceStatus(ByVal s As ServiceStatus)
        Select Case s.ServiceName
            Case GalaxyTrackDbName
                mGalaxyTrackDbStatus.SetState(s.State, s.ErrMsg)
            Case Sage500DbName
                mSage500DbStatus.SetState(s.State, s.ErrMsg)
        End Select
        RaiseEvent DatabaseConnectionStateChanged(s)
    End Sub
#End Region


#Region "Public Manager Methods"


    ''' <summary>
    ''' Returns an empty list, not Nothing, when called before InitManager has created the station
    ''' manager.
    ''' </summary>
    Public Shared Function GetAllStations() As List(Of StationInfo)
        If mStnMgr IsNot Nothing Then
            Return mStnMgr.GetStationList
        End If
        Return New List(Of StationInfo)
    End Function

    ''' <summary>
    ''' The return value tells the caller whether a refresh was actually requested, that is False
    ''' before initialization.
    ''' </summary>
    Public Shared Function UpdateStationList() As Boolean
        If mStnMgr IsNot Nothing Then
            mStnMgr.UpdateStationList()
            Return True
        End If
        Return False
    End Function

    Public Shared Function GetDatabaseStatus() As List(Of ServiceStatus)
        ' The new list holds the shared status objects themselves, so a caller keeping it sees
        ' later SetState changes.
        Return New List(Of ServiceStatus)(New ServiceStatus() {mGalaxyTrackDbStatus, mSage500DbStatus})
    End Function

#End Region

#Region "Manager Shutdown"
    Protected Sub ShutdownManager()
        AppLogger.LogMsgUncond(LogLevel.Info, "")
        ' Stops the email and station managers together, after the shutdown event has already
        ' ended ThreadMain's wait.
        ShutdownThreads(10000, mEmailMgr, mStnMgr)
    End Sub

#End Region

#Region "Station Changed Event Handler"
    ''' <summary>
    ''' Re-raises the instance-level station event as the shared StationChanged event, so
    ''' subscribers need no reference to this manager.
    ''' </summary>
    Public Sub mStnMgr_StationChanged(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)
        RaiseEvent StationChanged(EventType, StnInfo)
    End Sub
#End Region


#Region "Nested Types"
    Public Enum RunState
        Startup
        Idle
        Running
        Faulted
        Stopped
    End Enum

    Protected Enum SysEventCode
        Initialize
        ReInitialize
        ReaderStartupTimerExpired
        StationLogOn
        StationLogOff
        StartLoad
        StopLoad
        ItemScanned
        TagObserved
        SensorChange
        AntennaAlert
        StopSystem
        StationManagerInitialized
        RFIDStatusChanged
        RFIDConnectionChanged
        DigitalIOConnectionChanged
        HostStatusChanged
        HostIPAddressChanged
        NetworkSettingsChanged
        ReaderSettingsChanged
        ResetFault
    End Enum

    ''' <summary>
    ''' Pairs an event code with an optional payload of any type.
    ''' </summary>
    Protected Class SysEvent

        Private mEventCode As SysEventCode
        Private mData As Object

        Public ReadOnly Property EventCode() As SysEventCode
            Get
                EventCode = mEventCode
            End Get
        End Property

        Public ReadOnly Property Data() As Object
            Get
                Return mData
            End Get
        End Property

        Public Sub New(ByVal EventCode As SysEventCode, ByVal Data As Object)
            mEventCode = EventCode
            mData = Data
        End Sub

        Public Overrides Function ToString() As String
            If mData Is Nothing Then
                Return mEventCode.ToString
            Else
                ' The payload is concatenated through VB's string conversion, so StationLogOn with
                ' data 3 gives "StationLogOn with data: 3".
                Return mEventCode.ToString & " with data: " & mData & ""
            End If
        End Function

    End Class

    Private Class EventError
        Private mMessage As String

        ''' <summary>
        ''' Formats the message once at construction; for example, ("Reader {0} failed", 2) stores
        ''' "Reader 2 failed".
        ''' </summary>
        Public Sub New(ByVal s As String, ParamArray Params() As Object)
            mMessage = String.Format(s, Params)
        End Sub

        ReadOnly Property GetMessage() As String
            Get
                GetMessage = mMessage
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return mMessage
        End Function
    End Class

    ''' <summary>
    ''' Wraps a single requested RunState, which ToString reports by its enum name.
    ''' </summary>
    Private Class StateChangeRequest

        Private mState As RunState

        Public Sub New(ByVal s As RunState)
            mState = s
        End Sub

        Public ReadOnly Property CurrentState() As RunState
            Get
                CurrentState = mState
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return mState.ToString
        End Function

    End Class


#End Region

End Class
