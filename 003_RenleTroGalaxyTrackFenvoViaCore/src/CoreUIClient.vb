' Connects a UI client to the core service over a WCF duplex channel and keeps that connection
' alive. CoreUIClient is the proxy, and the service's callbacks arrive at CoreUICallbackHandler,
' which re-raises them as shared events. CoreUIClientControl holds one proxy at a time but a
' single InstanceContext for its whole life. Its ThreadMain loop subscribes, pings the service
' when idle, and after a failure closes the proxy, raises ConnectionStatusChanged and builds a
' replacement. Its public wrappers call the service only while the channel is Opened, and they
' turn any failure into an empty or Nothing result.
Imports System.ServiceModel
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading


''' <summary>
''' Wraps Core WCF Endpoint using duplex communication to accept callbacks
''' </summary>
Public Class CoreUIClient
    Inherits DuplexClientBase(Of ICoreUIService)
    Implements ICoreUIService
    Implements IDisposable

    Public Sub New(callbackInstance As InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    Public Sub New(callbackInstance As InstanceContext, configurationName As String)
        MyBase.New(callbackInstance, configurationName)
    End Sub

    Public Sub New(callbackInstance As InstanceContext, configurationName As String, remoteAddress As String)
        MyBase.New(callbackInstance, configurationName, remoteAddress)
    End Sub

    Public Sub New(callbackInstance As InstanceContext, configurationName As String, remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, configurationName, remoteAddress)
    End Sub

    Public Sub New(callbackInstance As InstanceContext, binding As Channels.Binding, remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' Mono 6.8's duplex client never ends its receive loop on Close, so Close waits out the close
    ''' timeout and then throws; there the channel is aborted instead. Elsewhere this is the base Close.
    ''' </summary>
    Public Overloads Sub Close()
        ' Type.GetType returns Nothing when the named type cannot be found, and the Mono.Runtime
        ' type exists only under the Mono runtime.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            MyBase.Abort()
        Else
            MyBase.Close()
        End If
    End Sub

    ''' <summary>
    ''' Using ends in Dispose, which closes the client: through Close above, so Mono aborts it.
    ''' </summary>
    Private Sub DisposeClient() Implements IDisposable.Dispose
        Close()
    End Sub

    ''' <summary>
    ''' Requests to subscribe to the callback service
    ''' </summary>
    Public Sub Subscribe() Implements ICoreUIService.Subscribe
        ' CoreUIClientControl makes this the first call on each new proxy, so it opens the
        ' channel, and success leaves State at Opened, which is what IsConnected tests.
        MyBase.Channel.Subscribe()
    End Sub

    ''' <summary>
    ''' Requests unsubscribe from the service callback
    ''' </summary>
    Public Sub Unsubscribe() Implements ICoreUIService.Unsubscribe
        MyBase.Channel.Unsubscribe()
    End Sub

    ''' <summary>
    ''' This operation and those below pass their arguments and results through the channel
    ''' unchanged.
    ''' </summary>
    Public Function DeleteStation(LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
        Return MyBase.Channel.DeleteStation(LineNumber)
    End Function

    Public Function GetAllStations() As List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Return MyBase.Channel.GetAllStations()
    End Function

    Public Function GetServiceStatuses() As List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
        Return MyBase.Channel.GetServiceStatuses()
    End Function

    Public Function GetStationList() As List(Of StationMaster) Implements ICoreUIService.GetStationList
        Return MyBase.Channel.GetStationList()
    End Function

    Public Function GetVersion() As String Implements ICoreUIService.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    Public Function InsertStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Return MyBase.Channel.InsertStation(StnMaster)
    End Function

    Public Function UpdateStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Return MyBase.Channel.UpdateStation(StnMaster)
    End Function

    Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
        Return MyBase.Channel.UpdateStationList()
    End Function


    Public Function GetUserList() As UserListResponse Implements ICoreUIService.GetUserList
        Return MyBase.Channel.GetUserList()
    End Function

    Public Function InsertUser(User As UserRecord) As Boolean Implements ICoreUIService.InsertUser
        Return MyBase.Channel.InsertUser(User)
    End Function

    Public Function UpdateUser(User As UserRecord) As Boolean Implements ICoreUIService.UpdateUser
        Return MyBase.Channel.UpdateUser(User)
    End Function

    Public Function DeleteUser(User As UserRecord) As Boolean Implements ICoreUIService.DeleteUser
        Return MyBase.Channel.DeleteUser(User)
    End Function

    Public Function GetSalesOrder(SONumber As String) As SalesOrderResponse Implements ICoreUIService.GetSalesOrder
        Return MyBase.Channel.GetSalesOrder(SONumber)
    End Function

    Public Function DeleteSalesOrder(SOKey As Integer, SONumber As String, User As UserRecord) As Boolean Implements ICoreUIService.DeleteSalesOrder
        Return MyBase.Channel.DeleteSalesOrder(SOKey, SONumber, User)
   End Function

    Public Function BackOrderSalesOrder(SONumber As String) As Boolean Implements ICoreUIService.BackOrderSalesOrder
        Return MyBase.Channel.BackOrderSalesOrder(SONumber)
    End Function

    Public Function GetSalesOrders(OrderType As SageShipPriority, OrderStatus As SalesOrderStatus) As SalesOrderListResponse Implements ICoreUIService.GetSalesOrders
        Return MyBase.Channel.GetSalesOrders(OrderType, OrderStatus)
    End Function

    Public Function GetCustomerEmailList() As CustomerEmailListResponse Implements ICoreUIService.GetCustomerEmailList
        Return MyBase.Channel.GetCustomerEmailList()
    End Function

    Public Function UpdateCustomerEmail(CustRec As CustomerEmailRecord) As Boolean Implements ICoreUIService.UpdateCustomerEmail
        Return MyBase.Channel.UpdateCustomerEmail(CustRec)
    End Function

    Public Function CreateCustomerEmail(CustRec As CustomerEmailRecord) As Boolean Implements ICoreUIService.CreateCustomerEmail
        Return MyBase.Channel.CreateCustomerEmail(CustRec)
    End Function

    Public Function DeleteCustomerEmail(CustRec As CustomerEmailRecord) As Boolean Implements ICoreUIService.DeleteCustomerEmail
        Return MyBase.Channel.DeleteCustomerEmail(CustRec)
    End Function

    Public Function GetSMTPServerSettings() As SMTPSettingsResponse Implements ICoreUIService.GetSMTPServerSettings
        Return MyBase.Channel.GetSMTPServerSettings
    End Function

    Public Function UpdateSMTPServerSettings(info As SMTPInfo) As Boolean Implements ICoreUIService.UpdateSMTPServerSettings
        Return MyBase.Channel.UpdateSMTPServerSettings(info)
    End Function

    Public Function GetActiveSageCustomerList() As SageCustomerListResponse Implements ICoreUIService.GetActiveSageCustomerList
        Return MyBase.Channel.GetActiveSageCustomerList
    End Function

    Public Function GetSageCustomer(CustID As String) As SageCustomerResponse Implements ICoreUIService.GetSageCustomer
        Return MyBase.Channel.GetSageCustomer(CustID)
    End Function

End Class


''' <summary>
''' Service Callback implementation
''' </summary>
Public Class CoreUICallbackHandler
    Implements ICoreUIServiceEvents

    ''' <summary>
    ''' Shared events, so handlers attached to the class receive callbacks from every handler
    ''' instance, including the one held in CoreUIClientControl's InstanceContext; each attachment
    ''' lasts until it is removed.
    ''' </summary>
    Public Shared Event ServiceStateStateChanged As ServiceStateChangedDelegate
    Public Shared Event StationEvent As StationChangedDelegate

    ''' <summary>
    ''' Service callback delegate invoking event versions
    ''' </summary>
    Public Sub ServiceStateChanged(DBStatus As ServiceStatus) Implements ICoreUIServiceEvents.ServiceStateChanged
        ' Passes the service's status to every subscriber of the shared event without change.
        RaiseEvent ServiceStateStateChanged(DBStatus)
    End Sub

    Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUIServiceEvents.StationChanged
        RaiseEvent StationEvent(EventType, StnInfo)
    End Sub

End Class

''' <summary>
''' Monitors the connection and activity of the CORE service from the client perspective
''' </summary>
Public Class CoreUIClientControl
    Inherits ThreadManager

    ''' <summary>
    ''' Raised with True after a successful Subscribe, and with False when an open connection is
    ''' lost or when a rebuild starts; it is raised from the thread running ThreadMain.
    ''' </summary>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    Const FIVE_SEC As Integer = 5000
    Const FIFTEEN_SEC As Integer = 15000
    Const ONE_HOUR As Integer = 3600000
    Const ONE_DAY As Integer = 24 * ONE_HOUR

    Private pEndPointName As String = "CoreWCFEndPoint"

    ''' <summary>
    ''' Sets the number of milliseconds that must pass since the last failure before another connect
    ''' attempt; ThreadMain sets it to 1.
    ''' </summary>
    Private pConnectTimer As Integer = FIVE_SEC
    ''' <summary>
    ''' Set by CloseChannel so that the ThreadMain loop builds a fresh proxy; it is also one of the
    ''' handles that ends that loop's wait early.
    ''' </summary>
    Private pReConnectEvent As ManualResetEvent = New ManualResetEvent(False)
    Private pEventHandle As ManualResetEvent
    Private pSubscribeEvent As ManualResetEvent

    ''' <summary>
    ''' Created once and shared by every proxy this object builds, so the same CoreUICallbackHandler
    ''' keeps receiving callbacks after a reconnect.
    ''' </summary>
    Private pInstanceContext As InstanceContext

    Private pAddress As Uri

    ''' <summary>
    ''' Replaced and set to Nothing by the ThreadMain loop, while the public wrappers read it from
    ''' their callers' threads.
    ''' </summary>
    Private pPxServer As CoreUIClient

    Private pStationName As String
    Private pStationMaster As StationMaster
    Private pErrCode As ErrorCode = ErrorCode.Success
    Private pErrMsg As String = ""
    Private pActivateTime As Date
    Private pSubscribeTime As Date

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' A proxy that is Faulted, Closed or still Created counts as disconnected, and so does
            ' Nothing after CloseChannel.
            Return (pPxServer IsNot Nothing AndAlso pPxServer.State = CommunicationState.Opened)
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "MVCOREClient"
        End Get
    End Property


    Public Sub New(EndPointName As String)
        MyBase.New
        pEndPointName = EndPointName
        pEventHandle = New ManualResetEvent(False)

        pSubscribeEvent = New ManualResetEvent(False)

        pInstanceContext = New InstanceContext(New CoreUICallbackHandler())

        ' Built here but not opened; the ThreadMain loop opens it by calling Subscribe.
        pPxServer = New CoreUIClient(pInstanceContext, pEndPointName)
    End Sub

    Protected Sub Connect()
    End Sub

    Public Function GetAllStations() As List(Of StationInfo)
        ' Returns an empty list when disconnected or when the call throws, which includes the case
        ' where the loop replaces or clears pPxServer between the IsConnected check and the call.
        Try
            If IsConnected Then
                Return pPxServer.GetAllStations()
            End If
        Catch ex As Exception

        End Try
        Return New List(Of StationInfo)
    End Function

    Public Sub UpdateStationList()
        Try
            If IsConnected Then
                pPxServer.UpdateStationList()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetAllUsers() As List(Of UserRecord)
        Try
            If IsConnected Then
                ' A Nothing reply throws NullReferenceException here, and the catch turns that
                ' into an empty list.
                Return pPxServer.GetUserList().UserList
            End If
        Catch ex As Exception

        End Try
        Return New List(Of UserRecord)

    End Function

    Public Function GetServiceStatuses() As List(Of ServiceStatus)
        Try
            If IsConnected Then
                Return pPxServer.GetServiceStatuses()
            End If
        Catch ex As Exception
        End Try
        ' Unlike the other wrappers, this falls back to Nothing rather than an empty list, so
        ' callers must check for it.
        Return Nothing
    End Function

    Public Function GetAllCustomerEmail() As List(Of CustomerEmailRecord)
        Try
            If IsConnected Then
                ' Uses the same fallback as GetAllUsers: an empty list on disconnect, on failure,
                ' or on a Nothing reply.
                Return pPxServer.GetCustomerEmailList().CustEmailList
            End If
        Catch ex As Exception

        End Try
        Return New List(Of CustomerEmailRecord)

    End Function

    ''' <summary>
    ''' Thread method for the handling of connection and reconnection to the endpoint service.  
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        ' InitializeState comes from ThreadManager, and the loop runs only when it returns True.
        If Me.InitializeState(States.Init) Then
            pActivateTime = Date.Now
            pSubscribeTime = Date.Now.Subtract(New TimeSpan(0, 0, 10))

            ' WaitAny returns the index of a signalled handle from this array, or
            ' WaitHandle.WaitTimeout when none is set before the timeout.
            Dim SelectArray() As WaitHandle = {pSubscribeEvent, pReConnectEvent, Me.ShutdownEvent}
            Dim Shutdown As Boolean = False
            Dim Connected As Boolean = False
            Dim timeout As Integer = FIVE_SEC
            Dim connectFailWatch As Stopwatch = New Stopwatch
            ' With a 1 ms threshold, the first attempt comes on the first pass, right after the
            ' initial 100 ms shutdown check.
            pConnectTimer = 1
            connectFailWatch.Start()
            Do
                Try
                    ' Checks for shutdown for up to 100 ms on every pass; once shutdown is
                    ' signalled, the loop exits at the end of this pass.
                    If (Me.ShutdownEvent.WaitOne(100, False)) Then
                        Shutdown = True
                    Else
                        ' Reset must come after CloseChannel, because CloseChannel sets this same
                        ' event; in the reverse order the event would stay set and the proxy would
                        ' be rebuilt on every pass.
                        If (pReConnectEvent.WaitOne(0, False) = True) Then
                            CloseChannel()
                            pReConnectEvent.Reset()
                            RaiseEvent ConnectionStatusChanged(Me, False)
                            ' The new proxy reuses pInstanceContext and stays unopened until
                            ' TryConnect, and restarting the watch delays that attempt by one
                            ' wait.
                            pPxServer = New CoreUIClient(pInstanceContext, pEndPointName)
                            connectFailWatch = Stopwatch.StartNew
                        End If

                        If (Not IsConnected) Then
                            ' Connected holds the last state that was reported, so a lost
                            ' connection raises False only once and restarts the retry watch.
                            If (Connected) Then
                                connectFailWatch = Stopwatch.StartNew
                                RaiseEvent ConnectionStatusChanged(Me, False)
                                Connected = False
                            End If
                            ' Trace of a failed attempt: CloseChannel clears the proxy and sets
                            ' pReConnectEvent, so WaitAny returns at once. The next pass rebuilds
                            ' the proxy and restarts the watch, which normally reads under 1 ms,
                            ' so the loop waits the full timeout (5 s if it has never connected)
                            ' before trying again.
                            If (connectFailWatch.ElapsedMilliseconds > pConnectTimer) Then
                                connectFailWatch.Reset()
                                If (Not TryConnect()) Then
                                    connectFailWatch = Stopwatch.StartNew
                                Else
                                    Connected = True
                                    RaiseEvent ConnectionStatusChanged(Me, True)
                                End If
                            End If
                        Else
                            ' Once a connection has been seen, every later wait lasts up to 15 s.
                            timeout = FIFTEEN_SEC
                        End If


                        Dim idx As Integer = WaitHandle.WaitAny(SelectArray, timeout, False)

                        ' 258 is the value of WaitHandle.WaitTimeout, so after a quiet interval
                        ' GetVersion acts as a keep-alive. If the link has died, the call throws
                        ' or faults the channel, the catch logs it, and the next pass finds
                        ' IsConnected False.
                        If (idx = 258 AndAlso (IsConnected)) Then
                            pPxServer.GetVersion()
                        End If


                    End If


                Catch ex As Exception

                    ' Exceptions are logged and the loop continues; only the shutdown event ends
                    ' it.
                    AppLogger.LogMsg(LogLevel.Error, "CoreUIClientControl Exception {0}", ex)

                End Try

            Loop Until Shutdown = True
            ' Unsubscribes and releases the last proxy when the loop ends.
            CloseChannel()
        End If
    End Sub

    Private Function TryConnect() As Boolean
        Try
            ' Success is judged only by Subscribe not throwing; any exception discards the proxy
            ' through CloseChannel.
            pPxServer.Subscribe()
            Return True
        Catch ex As Exception
            CloseChannel()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Unsubscribes only from an Opened proxy, closes a healthy proxy through the Mono-aware Close,
    ''' and aborts one that is faulted or whose shutdown throws. Afterwards pPxServer is Nothing and
    ''' pReConnectEvent is set, which makes ThreadMain build a replacement.
    ''' </summary>
    Private Sub CloseChannel()

        Try
            If (pPxServer IsNot Nothing) Then
                If (pPxServer.State <> CommunicationState.Faulted) Then
                    If (IsConnected) Then
                        pPxServer.Unsubscribe()
                    End If
                    pPxServer.Close()
                Else
                    pPxServer.Abort()
                End If
            End If
        Catch ex As Exception
            pPxServer.Abort()
        Finally
            pPxServer = Nothing
        End Try
        pReConnectEvent.Set()
    End Sub

    ''' <summary>
    ''' ConnectionStatusChanged passes the CoreUIClientControl as sender and the new connection
    ''' state as IsConnected.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)

End Class
