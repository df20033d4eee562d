' Watches for user inactivity on a background thread and keeps track of the logged-in user.
' ThreadMain waits on the shutdown event and mInactiveEvent for as long as
' MillisecondsUntilInactive allows. It raises Inactivity once the Active state has under half a
' second left, then drops back to Inactive. ActivityOccured and TimeSinceLastActivity push the
' deadline forward; TimeSinceLastActivity also folds in the operating system's last-input time
' from GetLastInputTime. Changing ActivityTimeout wakes the thread so it re-measures its wait, and
' a timeout of TimeSpan.MinValue means never time out.
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.GalaxyTrack.FenvoVia
Imports System.ServiceModel


Public Class LoginControl
    Inherits ThreadManager

#Region "Object Members"
    ''' <summary>
    ''' Only moves forward; ActivityOccured advances it, and so does TimeSinceLastActivity when the
    ''' OS reports newer input.
    ''' </summary>
    Protected mLastActivityTime As Date
    Protected mActivityTimeout As TimeSpan
    Protected mUser As Core.UserRecord
    ''' <summary>
    ''' The ActivityTimeout setter signals this to cut the thread's current wait short, and the
    ''' thread resets it after waking.
    ''' </summary>
    Protected mInactiveEvent As New ManualResetEvent(False)

    Friend Shared ReadOnly DefaultMinTimeoutTime As New TimeSpan(0, 0, 30)
    Friend Shared ReadOnly DefaultMaxTimeoutTime As New TimeSpan(12, 0, 0)
    Protected mCurrentState As RunState = RunState.Inactive

    Protected Enum RunState
        Inactive
        Active
        LoggedOut
        LoggedIn
    End Enum
#End Region

#Region "Object Cons"
    Public Sub New(ActivityTimeout As TimeSpan)
        MyBase.New()

        ' The argument is clamped in place through ByRef before it is stored.
        NormalizeInactivityTimespan(ActivityTimeout)
        mActivityTimeout = ActivityTimeout
        mLastActivityTime = Now
    End Sub
#End Region

#Region "Object Overrides"
    Public Overrides ReadOnly Property Name As String
        Get
            Return "Login Manager Thread"
        End Get
    End Property
#End Region

#Region "Delegates"
    Public Delegate Sub InactivityDelegate(sender As LoginControl)
#End Region
#Region "Events"
    Public Event Inactivity As InactivityDelegate
#End Region
#Region "Object Interface"
    Public Sub ActivityOccured()
        mLastActivityTime = Now
        ' Marking the state Active is what lets ThreadMain count toward an Inactivity event.
        If mCurrentState <> RunState.Active Then
            mCurrentState = RunState.Active
        End If
    End Sub

    Public Sub LogInUser(UserList As List(Of Core.UserRecord))
        ActivityOccured()
        'User can only login in no user is currently set.
        If mUser Is Nothing Then
            ' The form gets the last user name from configuration, and a confirmed choice becomes
            ' the current user and is saved back as the new last user.
            Using l As New LoginForm1(App.Configuration.LastUserLoggedIn)
                l.SetUserList(UserList)
                If l.ShowDialog() = DialogResult.OK Then
                    mUser = l.SelectedUser
                    App.Configuration.LastUserLoggedIn = mUser.UserName
                    App.Configuration.Write()
                End If
            End Using
        End If
    End Sub

    Public Sub LogOutUser()
        mUser = Nothing

        ' While Inactive, the monitor raises no Inactivity until ActivityOccured is called again.
        mCurrentState = RunState.Inactive
    End Sub

    Public Shared Sub NormalizeInactivityTimespan(ByRef value As TimeSpan)
        ' TimeSpan.MinValue marks "never time out" and is left unclamped; otherwise 10 seconds
        ' becomes 30 seconds and 24 hours becomes 12 hours.
        If value.Equals(TimeSpan.MinValue) Then
        Else
            If value.CompareTo(DefaultMinTimeoutTime) < 0 Then
                value = DefaultMinTimeoutTime
            ElseIf value.CompareTo(DefaultMaxTimeoutTime) > 0 Then
                value = DefaultMaxTimeoutTime
            End If
        End If
    End Sub
#End Region
#Region "Object Properites"


    Public Property ActivityTimeout As TimeSpan
        Get
            Return mActivityTimeout
        End Get
        Set(value As TimeSpan)
            NormalizeInactivityTimespan(value)
            mActivityTimeout = value
            mInactiveEvent.Set() ' if the thread is waiting, release it so that it times out when expected
        End Set
    End Property

    Public ReadOnly Property MillisecondsUntilInactive As Integer
        Get
            Try
                Dim FakeInactivityTime As Integer = Integer.MaxValue
                If mActivityTimeout.Equals(TimeSpan.MinValue) Then Return FakeInactivityTime ' if inactivity timeout is set to infinity, then just return Maxint
                ' When not Active, the full timeout is returned, e.g. 5 minutes gives 300000. When
                ' Active, only what is left is returned, e.g. 5 minutes with 2 minutes idle gives
                ' 180000, floored at 0. An exception yields 0, so the thread checks again at once.
                FakeInactivityTime = mActivityTimeout.TotalMilliseconds
                If mCurrentState = RunState.Active Then
                    FakeInactivityTime = mActivityTimeout.Subtract(TimeSinceLastActivity).TotalMilliseconds

                    RenleTro.Logger.AppLogger.LogMsg(LogLevel.Verbose, "Logout happening in {0} ms", FakeInactivityTime.ToString)
                    If FakeInactivityTime < 0 Then FakeInactivityTime = 0
                End If
                Return FakeInactivityTime
            Catch ex As Exception
                RenleTro.Logger.AppLogger.LogMsg(LogLevel.Error, "ERROR: {0}", ex)
            End Try
            Return 0
        End Get
    End Property

    Public ReadOnly Property TimeSinceLastActivity As TimeSpan
        Get
            ' this value is never allowed to decrease!  or we could get some nasty loops. 
            Dim newActivityTime As Date = Date.Now.AddSeconds(0 - GetLastInputTime())
            ' GetLastInputTime gives whole seconds since the last OS input, and the later of that
            ' moment and the recorded time is kept.
            If newActivityTime.CompareTo(mLastActivityTime) >= 0 Then
                mLastActivityTime = newActivityTime
            End If
            Return Now.Subtract(mLastActivityTime)
        End Get
    End Property

    Public ReadOnly Property TimeoutTime As Date
        Get
            Return mLastActivityTime.Add(mActivityTimeout)
        End Get
    End Property

    Public ReadOnly Property IsActive As Boolean
        Get
            Return mCurrentState = RunState.Active
        End Get
    End Property

    Public ReadOnly Property CurrentUser As Core.UserRecord
        Get
            Return mUser
        End Get
    End Property

    Public ReadOnly Property UserLoggedIn As Boolean
        Get
            Return IsNothing(mUser) = False
        End Get
    End Property
#End Region

#Region "Threading Overrides"
    Protected Overrides Sub ThreadMain()
        Try
            Dim waitHandles As WaitHandle() = {Me.ShutdownEvent, mInactiveEvent}
            Dim Shutdown As Boolean = False
            Dim result As Integer = -1

            Do
                Try
                    ' Only this zero-wait check sets Shutdown, so after the event is set the loop
                    ' makes one more pass, and that pass's WaitAny returns at once.
                    If Me.ShutdownEvent.WaitOne(0, False) Then Shutdown = True

                    ' WaitAny returns 0 for shutdown, 1 when the timeout setting changed, or
                    ' WaitTimeout at the deadline; each case falls through to the state check
                    ' below.
                    result = WaitHandle.WaitAny(waitHandles, MillisecondsUntilInactive, False)
                    If result = 0 Then
                        'shut down
                    ElseIf result = 1 Then
                        mInactiveEvent.Reset()
                    Else
                        ' timeout 
                    End If

                    If mActivityTimeout.Equals(TimeSpan.MinValue) Then

                    Else
                        If mCurrentState = RunState.Active Then
                            ' The 500 ms margin covers a wait that wakes slightly early, and the
                            ' state change after it makes the event fire once per active period.
                            If MillisecondsUntilInactive < 500 Then

                                RaiseEvent Inactivity(Me)
                                mCurrentState = RunState.Inactive
                            End If
                        End If
                    End If
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, "Inactivity Monitor ERROR: {0}", ex)
                End Try
            Loop While Shutdown = False
        Catch ex As Exception
            RenleTro.Logger.AppLogger.LogMsg(LogLevel.Error, "Inactivity Monitor ERROR: {0}", ex.Message)
        End Try
    End Sub

#End Region
End Class
