Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Threading
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Threading

''' <summary>
''' Keeps the live StationInfo of every station: the rows of the station list (GalaxyTrackCoreService.GetAllStations)
''' plus any station that signed in without a row. The station service's Shared events (sign-in, log-off, status,
''' transaction) are queued by their handlers and applied on this manager's thread; StationChanged is raised with a
''' copy of the station's info, so subscribers never hold the live object.
''' </summary>
Public Class StationManager
    Inherits ThreadManager

#Region "Class Variables"

    ''' <summary>Live station info by station name (case-insensitive); every access holds the lock on it.</summary>
    Private ReadOnly mStations As New Dictionary(Of String, StationInfo)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Work queued by the event handlers, run in order on the manager thread.</summary>
    Private ReadOnly mPending As New ConcurrentQueue(Of Action)
    Private ReadOnly mWakeEvent As New AutoResetEvent(False)

#End Region

#Region "Events"

    Public Event StationChanged As StationChangedDelegate

#End Region

#Region "Main Thread"

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "StationManager"
        End Get
    End Property

    Protected Overrides Sub ThreadMain()
        AddHandler GalaxyTrackCoreService.ClientConnectionChanged, AddressOf OnClientConnectionChanged
        AddHandler GalaxyTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdate
        AddHandler GalaxyTrackCoreService.ClientTransactionReceived, AddressOf OnClientTransactionReceived
        Try
            Dim waitHandles() As WaitHandle = New WaitHandle() {ShutdownEvent, mWakeEvent}
            Do
                Dim idx As Integer = WaitHandle.WaitAny(waitHandles)
                If idx = 0 Then Exit Do
                RunPending()
            Loop
        Finally
            RemoveHandler GalaxyTrackCoreService.ClientConnectionChanged, AddressOf OnClientConnectionChanged
            RemoveHandler GalaxyTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdate
            RemoveHandler GalaxyTrackCoreService.ClientTransactionReceived, AddressOf OnClientTransactionReceived
        End Try
    End Sub

    Private Sub RunPending()
        Dim work As Action = Nothing
        Do While mPending.TryDequeue(work)
            Try
                work()
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "StationManager: station event failed: {0}", ex)
            End Try
        Loop
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' A copy of every station's info, ordered by name; changing it changes nothing here.
    ''' </summary>
    Public Function GetStationList() As List(Of StationInfo)
        SyncLock mStations
            Return mStations.Values.OrderBy(Function(s) s.Name, StringComparer.OrdinalIgnoreCase).Select(Function(s) CopyOf(s)).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Re-reads the station rows: a new row raises Added, a station whose row is gone raises Removed (unless it is
    ''' signed in). A row read that fails changes nothing. Runs on the caller's thread.
    ''' </summary>
    Public Sub UpdateStationList()
        Dim rows As List(Of StationMaster) = Nothing
        If Not GalaxyTrackCoreService.GetAllStations(rows) Then
            AppLogger.LogMsg(LogLevel.Warning, "StationManager: the station list could not be read; the stations are unchanged.")
            Return
        End If

        Dim changes As New List(Of KeyValuePair(Of StationEventType, StationInfo))
        SyncLock mStations
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each row In rows
                If row Is Nothing OrElse String.IsNullOrEmpty(row.Name) OrElse Not names.Add(row.Name) Then Continue For
                Dim info As StationInfo = Nothing
                If mStations.TryGetValue(row.Name, info) Then
                    ' A signed-in station keeps the master its sign-in reported (user, address); an offline one takes the row.
                    If Not info.IsOnLine Then info.StnMaster = row
                Else
                    info = New StationInfo(row, New StationStatus)
                    mStations.Add(row.Name, info)
                    changes.Add(New KeyValuePair(Of StationEventType, StationInfo)(StationEventType.Added, CopyOf(info)))
                End If
            Next
            For Each gone In mStations.Values.Where(Function(s) Not names.Contains(s.Name) AndAlso Not s.IsOnLine).ToList()
                mStations.Remove(gone.Name)
                changes.Add(New KeyValuePair(Of StationEventType, StationInfo)(StationEventType.Removed, CopyOf(gone)))
            Next
        End SyncLock

        For Each change In changes
            Raise(change.Key, change.Value)
        Next
    End Sub

#End Region

#Region "Station Service Event Handlers"

    ' The handlers run on the WCF threads of the station service; they only queue the change.

    Private Sub OnClientConnectionChanged(StnMaster As StationMaster, IsLoggedOn As Boolean)
        Queue(Sub() ApplyConnection(StnMaster, IsLoggedOn))
    End Sub

    Private Sub OnClientStatusUpdate(StnMaster As StationMaster, StnStatus As StationStatus)
        Queue(Sub() ApplyStatus(StnMaster, StnStatus))
    End Sub

    Private Sub OnClientTransactionReceived(StnMaster As StationMaster, TransactionType As String)
        Queue(Sub() ApplyTransaction(StnMaster, TransactionType))
    End Sub

    Private Sub Queue(work As Action)
        mPending.Enqueue(work)
        mWakeEvent.Set()
    End Sub

#End Region

#Region "Applying Station Events"

    ''' <summary>
    ''' A sign-in of an offline (or unknown) station raises ConnStarted; a repeated sign-in while on line (e.g. an
    ''' operator logging on at the station) raises StatusChanged with the new master; a log-off raises ConnStopped.
    ''' </summary>
    Private Sub ApplyConnection(StnMaster As StationMaster, IsLoggedOn As Boolean)
        If Not IsStation(StnMaster) Then Return
        Dim eventType As StationEventType
        Dim copy As StationInfo
        SyncLock mStations
            Dim info As StationInfo = Nothing
            Dim known As Boolean = mStations.TryGetValue(StnMaster.Name, info)
            If IsLoggedOn Then
                If Not known Then
                    info = New StationInfo(StnMaster, New StationStatus)
                    mStations.Add(StnMaster.Name, info)
                End If
                TakeMaster(info, StnMaster)
                If info.IsOnLine Then
                    eventType = StationEventType.StatusChanged
                Else
                    EnsureStatus(info)
                    info.StationLoggedOn()
                    eventType = StationEventType.ConnStarted
                End If
            Else
                ' A refused sign-in also reports IsLoggedOn = False; for an offline station that changes nothing.
                If Not known OrElse Not info.IsOnLine Then Return
                TakeMaster(info, StnMaster)
                info.StationLoggedOff()
                info.StnStatus.IsRunning = False
                eventType = StationEventType.ConnStopped
            End If
            copy = CopyOf(info)
        End SyncLock
        Raise(eventType, copy)
    End Sub

    ''' <summary>
    ''' A status report: the station's enabled/running flags as it sent them; a station that reports is on line.
    ''' </summary>
    Private Sub ApplyStatus(StnMaster As StationMaster, StnStatus As StationStatus)
        If Not IsStation(StnMaster) Then Return
        Dim copy As StationInfo
        SyncLock mStations
            Dim info As StationInfo = Nothing
            If Not mStations.TryGetValue(StnMaster.Name, info) Then
                info = New StationInfo(StnMaster, New StationStatus)
                mStations.Add(StnMaster.Name, info)
            End If
            TakeMaster(info, StnMaster)
            EnsureStatus(info)
            If StnStatus IsNot Nothing Then
                info.StnStatus.IsEnabled = StnStatus.IsEnabled
                info.StnStatus.IsRunning = StnStatus.IsRunning
            End If
            info.StnStatus.IsOnLine = True
            info.LogTransaction("Status")
            copy = CopyOf(info)
        End SyncLock
        Raise(StationEventType.StatusChanged, copy)
    End Sub

    ''' <summary>
    ''' A transaction only stamps the station's last transaction; no event is raised for it.
    ''' </summary>
    Private Sub ApplyTransaction(StnMaster As StationMaster, TransactionType As String)
        If Not IsStation(StnMaster) Then Return
        SyncLock mStations
            Dim info As StationInfo = Nothing
            If mStations.TryGetValue(StnMaster.Name, info) Then info.LogTransaction(TransactionType)
        End SyncLock
    End Sub

#End Region

#Region "Helpers"

    Private Shared Function IsStation(StnMaster As StationMaster) As Boolean
        Return StnMaster IsNot Nothing AndAlso Not StnMaster.IsError AndAlso Not String.IsNullOrEmpty(StnMaster.Name)
    End Function

    ''' <summary>
    ''' The master the station service read (StationMaster table) carries the signed-in user and the address.
    ''' </summary>
    Private Shared Sub TakeMaster(info As StationInfo, StnMaster As StationMaster)
        info.StnMaster = StnMaster
    End Sub

    Private Shared Sub EnsureStatus(info As StationInfo)
        If info.StnStatus Is Nothing Then info.StnStatus = New StationStatus
    End Sub

    Private Shared Function CopyOf(info As StationInfo) As StationInfo
        Dim status As StationStatus = Nothing
        If info.StnStatus IsNot Nothing Then
            status = New StationStatus With {.IsOnLine = info.StnStatus.IsOnLine, .IsEnabled = info.StnStatus.IsEnabled, .IsRunning = info.StnStatus.IsRunning}
        End If
        Return New StationInfo(info.StnMaster, status) With {
            .LastTxTime = info.LastTxTime,
            .LastTransaction = info.LastTransaction,
            .LoggedOn = info.LoggedOn,
            .LoggedOff = info.LoggedOff}
    End Function

    ''' <summary>Raised outside the lock; a failing subscriber is logged and does not stop the others' updates.</summary>
    Private Sub Raise(eventType As StationEventType, info As StationInfo)
        Try
            RaiseEvent StationChanged(eventType, info)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "StationManager: StationChanged({0}, {1}) handler failed: {2}", eventType, info.Name, ex)
        End Try
    End Sub

#End Region

End Class
