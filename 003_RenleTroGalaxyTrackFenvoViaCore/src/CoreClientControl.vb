' Keeps a station signed in to a remote core service over WCF and wraps that service's operations
' in methods that report success as a Boolean and hand back a reply. A background worker
' (ThreadMain) owns one long-lived connection. It authenticates on a back-off schedule, raises
' ConnectionStatusChanged and AuthenticationChanged, and pushes station status. Each public API
' method opens its own short-lived CoreClient and sends the shared auth token. If the server
' answers NotAuthorized, the method re-authenticates and retries once. Any exception sets
' mAuthInfoEvent, so the worker drops and rebuilds its connection. Restart supplies the endpoint
' name and activation key and wakes the worker. State shared across threads is mAuth (guarded by
' mAuthLock), mAuthToken and the last-error fields.
Imports System.ServiceModel
Imports RenleTro.GS1.Base
Imports RenleTro.GS1
Imports System.Threading
Imports RenleTro.Threading
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS

Public Class CoreClientControl
    Inherits ThreadManager

    Private Const CLIENT_ERROR_RETRY_TIME As Integer = 100

    ''' <summary>
    ''' Intervals are in milliseconds. NORMAL is the worker's wait between status heartbeats while
    ''' connected. ERROR is its wait while disconnected, and the back-off after DatabaseError or
    ''' ServerFault.
    ''' </summary>
    Private Const CONNECTION_RETRY_INTERVAL_NORMAL As Integer = 15 * 1000
    Private Const CONNECTION_RETRY_INTERVAL_ERROR As Integer = 5 * 1000
    Private Const CONNECTION_RETRY_INTERVAL_NOT_AUTHORIZED As Integer = 60 * 1000
    ''' <summary>
    ''' 24 * 60 * 1000 = 1,440,000 ms, which is 24 minutes.
    ''' </summary>
    Private Const CONNECTION_RETRY_INTERVAL_INVALID_ACTIVATION As Integer = 24 * 60 * 1000

    ''' <summary>
    ''' Milliseconds that must pass on ConnectionStopper before the worker tries to authenticate
    ''' again. ThreadMain starts it at 1, so the first attempt is almost immediate. Afterwards it
    ''' changes only when authentication fails with one of the codes listed in ThreadMain, so a
    ''' later disconnect reuses the last back-off chosen.
    ''' </summary>
    Private mReconnectInterval As Integer

    Private mEndpointName As String

    ''' <summary>
    ''' Owned by the worker thread and used only for authentication, log-off and station status. The
    ''' API methods never use it; each of them opens its own client.
    ''' </summary>
    Private mConnection As CoreClient

    ''' <summary>
    ''' Base64 of the UTF-8 bytes of the serial number, produced by AdjB64 and sent as the
    ''' activation key on every authentication.
    ''' </summary>
    Private mActKey As String
    ''' <summary>
    ''' Last authentication result. CheckAuthentication replaces it under mAuthLock, and
    ''' IsAuthorized reads it under the same lock, so callers on other threads see a whole response.
    ''' </summary>
    Private mAuth As CoreAuthResponse
    Private ReadOnly mAuthLock As New Object
    ''' <summary>
    ''' Token from the last authentication, passed with every service call. CloseConnection clears
    ''' it.
    ''' </summary>
    Private mAuthToken As String
    ''' <summary>
    ''' Last error code and message, set from each authentication reply or from the exception when
    ''' authentication throws.
    ''' </summary>
    Private mErrCode As ErrorCode
    Private mErrMsg As String
    Private mUsr As UserRecord

    ''' <summary>
    ''' Set when ThreadMain begins. UpTime measures from it.
    ''' </summary>
    Private mStartTime As DateTime
    Private mConnectedTime As DateTime

    ''' <summary>
    ''' The enabled and running flags that SendStationStatus pushes to the server. SetStationStatus
    ''' changes them.
    ''' </summary>
    Private mStationStatus As StationStatus

    ''' <summary>
    ''' Manual-reset events stay signaled until the worker resets them. mAuthInfoEvent asks the
    ''' worker to rebuild the connection. mStationStatusEvent asks it to push status. Both also end
    ''' the worker's WaitAny early.
    ''' </summary>
    Private mAuthInfoEvent, mConnectEvent, mStationStatusEvent As ManualResetEvent

    Public Delegate Sub AuthenticationChangedDelegate(sender As Object, AuthRsp As CoreAuthResponse)
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)

    ''' <summary>
    ''' These events are raised from the worker thread. CheckAuthentication can also raise
    ''' AuthenticationChanged on the thread of an API caller, so handlers run on whichever thread
    ''' raised them.
    ''' </summary>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event AuthenticationChanged As AuthenticationChangedDelegate

    ''' <summary>
    ''' Starts signed out: the events and state that Restart and the worker thread use.
    ''' </summary>
    Public Sub New()
        ' Starting with a NotAuthorized error keeps IsAuthorized and IsConnected false until the
        ' first successful authentication. Until then every API method replies NotAuthorized
        ' without contacting the server.
        mAuth = New CoreAuthResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)
        mStationStatus = New StationStatus()
        mAuthInfoEvent = New ManualResetEvent(False)
        mConnectEvent = New ManualResetEvent(False)
        mStationStatusEvent = New ManualResetEvent(False)
    End Sub


#Region "Authentication Access"

    ''' <summary>
    ''' Encodes the string's UTF-8 bytes as Base64; for example "AB" gives bytes 0x41 0x42 and the
    ''' result "QUI=". If encoding throws, for instance on a Nothing input, the error is logged and
    ''' Nothing is returned.
    ''' </summary>
    Private Function AdjB64(s As String) As String
        Dim b64 As String = Nothing

        Try
            b64 = Convert.ToBase64String(System.Text.ASCIIEncoding.UTF8.GetBytes(s))
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERRORS, My.Resources.ERR_BASE64_ENCODE2, s, ex.Message)
        End Try

        Return b64
    End Function

    ''' <summary>
    ''' Stores the new endpoint and key before setting mAuthInfoEvent, so the worker sees the new
    ''' values when it wakes. The method returns at once. The worker then closes the old connection,
    ''' opens one to the new endpoint and authenticates on its schedule.
    ''' </summary>
    Public Sub Restart(EndPointName As String, SerialNumber As String)
        mEndpointName = EndPointName
        mActKey = AdjB64(SerialNumber)

        mAuthInfoEvent.Set()
    End Sub

    ''' <summary>
    ''' True only after a successful authentication. The lock keeps this read from overlapping
    ''' CheckAuthentication's replacement of mAuth.
    ''' </summary>
    Private Function IsAuthorized() As Boolean
        SyncLock mAuthLock
            Return (mAuth IsNot Nothing) AndAlso (Not mAuth.IsError)
        End SyncLock
    End Function

    Private Sub UpdateLastError(M As CoreMessage)
        mErrCode = M.ErrCode
        mErrMsg = M.ErrMsg
    End Sub

    ''' <summary>
    ''' A faulted WCF channel cannot be closed cleanly, so it is aborted instead. Log-off is sent
    ''' only while the station is authenticated on an open channel. Any failure during log-off or
    ''' close falls back to Abort. The connection and the token are cleared in every case, so
    ''' IsConnected is false afterwards.
    ''' </summary>
    Private Sub CloseConnection()
        If (mConnection IsNot Nothing) Then
            Try
                If (mConnection.State <> CommunicationState.Faulted) Then
                    If (IsConnected) Then
                        mConnection.StationLogOff(mAuthToken)
                    End If

                    mConnection.Close()
                Else
                    mConnection.Abort()
                End If
            Catch ex As Exception
                mConnection.Abort()
            Finally
                mConnection = Nothing
            End Try
        End If

        mAuthToken = Nothing
    End Sub

    ''' <summary>
    ''' Authenticates through the worker's shared connection with the activation key and the current
    ''' user record, then stores the new response and token. It is called both from ThreadMain and
    ''' from API methods on caller threads. AuthenticationChanged is raised here only when the error
    ''' code differs from the previous one: NotAuthorized followed by success raises it, two
    ''' NotAuthorized replies in a row do not. If the call throws, mAuth keeps its old value, the
    ''' error becomes NoResponse and the result is False.
    ''' </summary>
    Private Function CheckAuthentication() As Boolean
        Dim rv As Boolean = False

        Try
            ' The previous code is captured before the lock. It is compared with the new response
            ' to decide whether the change event fires.
            Dim LastCode As ErrorCode = mAuth.ErrCode

            SyncLock mAuthLock
                mAuth = mConnection.AuthenticateStation(mActKey, mUsr)
                rv = Not mAuth.IsError
                mAuthToken = mAuth.AuthToken

                If (LastCode <> mAuth.ErrCode) Then
                    RaiseEvent AuthenticationChanged(Me, mAuth)
                End If

                UpdateLastError(mAuth)
            End SyncLock
        Catch ex As Exception
            mErrCode = ErrorCode.NoResponse
            mErrMsg = ex.Message

            mAuthInfoEvent.Set() 'Try Again
        End Try

        Return rv
    End Function

#End Region

#Region "Connection Info"
    ''' <summary>
    ''' Requires both an open channel and a successful authentication. A channel that is open but
    ''' rejected still counts as disconnected.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return (mConnection IsNot Nothing) AndAlso (mConnection.State = CommunicationState.Opened) AndAlso (mAuth IsNot Nothing) AndAlso (Not mAuth.IsError)
        End Get
    End Property

    ''' <summary>
    ''' Measured from the start of the worker thread. Before ThreadMain runs, mStartTime is
    ''' DateTime.MinValue, so the value is very large.
    ''' </summary>
    Public ReadOnly Property UpTime As TimeSpan
        Get
            Return (DateTime.Now - mStartTime)
        End Get
    End Property

    Public ReadOnly Property LastErrorCode As ErrorCode
        Get
            Return mErrCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage As String
        Get
            Return mErrMsg
        End Get
    End Property

    ''' <summary>
    ''' Passed to AuthenticateStation on the next authentication. Setting it does not trigger
    ''' re-authentication by itself.
    ''' </summary>
    Public Property UsrRecord As UserRecord
        Get
            Return mUsr
        End Get
        Set(value As UserRecord)
            mUsr = value
        End Set
    End Property

#End Region

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Core Connection Manager"
        End Get
    End Property

#Region "API Interface Functions"

    ''' <summary>
    ''' Pattern shared by the API methods. A fresh CoreClient per call keeps calls off the worker's
    ''' channel. When not authorized, a NotAuthorized reply is built locally without contacting the
    ''' server. When the server answers NotAuthorized, for example for an expired token,
    ''' CheckAuthentication re-authenticates and the call is retried once with the new token. A
    ''' second NotAuthorized is returned as is.
    ''' </summary>
    Public Function GetUsers(ByRef reply As UserListResponse) As Boolean

        reply = Nothing

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.GetUserList(mAuthToken)
                If (reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    reply = c.GetUserList(mAuthToken)
                End If
            Else
                reply = New UserListResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            ' A failed call also signals the worker thread, which drops the shared connection and
            ' runs its reconnect schedule.
            mAuthInfoEvent.Set()
        End Try

        ' Reply is Nothing when the call threw before any reply arrived, or when the service
        ' returned Nothing. The caller still gets a ServerFault reply instead of Nothing.
        If (reply Is Nothing) Then
            reply = New UserListResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same authorize, retry-once and reconnect-on-exception pattern as GetUsers, for the sales
    ''' orders waiting to be picked.
    ''' </summary>
    Public Function GetOpenSalesOrdersToPick(OrderType As SageShipPriority, OrderStatus As SalesOrderStatus, ByRef reply As SalesOrderListResponse) As Boolean

        reply = Nothing

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.GetSalesOrdersToPick(mAuthToken, OrderType, OrderStatus)
                If (reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    reply = c.GetSalesOrdersToPick(mAuthToken, OrderType, OrderStatus)
                End If
            Else
                reply = New SalesOrderListResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New SalesOrderListResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern as GetUsers, asking the service how much of the shipment item is available.
    ''' </summary>
    Public Function CheckAvailableIMSQty(GSI As GalaxyShipmentItem, ByRef reply As IMSQtyResponse) As Boolean

        reply = Nothing

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.CheckAvailableIMSQty(mAuthToken, GSI)
                If (reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    reply = c.CheckAvailableIMSQty(mAuthToken, GSI)
                End If
            Else
                reply = New IMSQtyResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New IMSQtyResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern as GetUsers. It asks the service to open the given sales order for picking.
    ''' </summary>
    Public Function SelectSalesOrderForPicking(SalesOrderNo As String, ByRef reply As GalaxyOrderResponse) As Boolean

        reply = Nothing

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.OpenSalesOrderForPicking(mAuthToken, SalesOrderNo)
                If (reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    reply = c.OpenSalesOrderForPicking(mAuthToken, SalesOrderNo)
                End If
            Else
                reply = New GalaxyOrderResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New GalaxyOrderResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern as GetUsers, but the not-authorized and server-fault replies use different
    ''' resource messages.
    ''' </summary>
    Public Function SelectSalesOrderForPacking(ShipKey As Integer, ByRef reply As GalaxyOrderResponse) As Boolean

        reply = Nothing

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.OpenSalesOrderForPacking(mAuthToken, ShipKey)
                If (reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    reply = c.OpenSalesOrderForPacking(mAuthToken, ShipKey)
                End If
            Else
                reply = New GalaxyOrderResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTH_VENDOR)
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New GalaxyOrderResponse(ErrorCode.ServerFault, My.Resources.ERR_SRV_DEFAULT)
        End If

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Here the reply is pre-filled with NotAuthorized, so there is no Else branch. If the call
    ''' throws, the reply stays that NotAuthorized value rather than becoming ServerFault. The
    ''' Nothing check below only catches a Nothing returned by the service.
    ''' </summary>
    Public Function LookupItemByUPC(ByVal UPC As String, ByRef reply As ItemResponse) As Boolean

        reply = New ItemResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.LookupItemByUPC_IMS(mAuthToken, UPC)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.LookupItemByUPC_IMS(mAuthToken, UPC)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New ItemResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern as LookupItemByUPC, resolving a slot ID to its bin location.
    ''' </summary>
    Public Function LookupBINLocationBySlotID(ByVal SlotID As String, ByRef reply As SlotLocationResponse) As Boolean

        reply = New SlotLocationResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.LookupBINLocationBySlotID(mAuthToken, SlotID)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.LookupBINLocationBySlotID(mAuthToken, SlotID)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New SlotLocationResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern as LookupItemByUPC, looking up a single cart.
    ''' </summary>
    Public Function LookupCartbyCartId(ByVal CartId As String, ByRef reply As CartResponse) As Boolean
        reply = New CartResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.LookupCart(mAuthToken, CartId)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.LookupCart(mAuthToken, CartId)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CartResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern, returning a list of carts for the given cart ID.
    ''' </summary>
    Public Function LookupAllShipmentCarts(ByVal CartId As String, ByRef reply As CartListResponse) As Boolean
        reply = New CartListResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.LookupAllShipmentCarts(mAuthToken, CartId)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.LookupAllShipmentCarts(mAuthToken, CartId)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CartListResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern. It links the cart to the shipment identified by ShipKey.
    ''' </summary>
    Public Function AssignCarttoShipment(ByVal CartId As String, ByVal ShipKey As Integer, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.AssignCartToShipment(mAuthToken, CartId, ShipKey)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.AssignCartToShipment(mAuthToken, CartId, ShipKey)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern. It calls the service's RemoveCartFromShipments for the cart.
    ''' </summary>
    Public Function RemoveCartFromShipment(ByVal CartId As String, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.RemoveCartFromShipments(mAuthToken, CartId)

                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.RemoveCartFromShipments(mAuthToken, CartId)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' The pick and pack order methods from here on follow the pre-filled-reply pattern of
    ''' LookupItemByUPC, each forwarding the order to its matching service call.
    ''' </summary>
    Public Function UpdatePickOrder(ByVal PickOrder As GalaxyOrder, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.UpdatePickOrder(mAuthToken, PickOrder)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.UpdatePickOrder(mAuthToken, PickOrder)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    Public Function PausePickOrder(ByVal PickOrder As GalaxyOrder, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.PausePickOrder(mAuthToken, PickOrder)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.PausePickOrder(mAuthToken, PickOrder)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Also passes the shipment items and user name along with the order being cancelled.
    ''' </summary>
    Public Function CancelPickOrder(ByVal PickOrder As GalaxyOrder, ByVal GSIList As List(Of GalaxyShipmentItem), ByVal userName As String, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.CancelPickOrder(mAuthToken, PickOrder, GSIList, userName)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.CancelPickOrder(mAuthToken, PickOrder, GSIList, userName)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    Public Function BackorderPickOrder(ByVal PickOrder As GalaxyOrder, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.BackorderPickOrder(mAuthToken, PickOrder)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.BackorderPickOrder(mAuthToken, PickOrder)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    Public Function UpdatePackOrder(ByVal PackOrder As GalaxyOrder, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.UpdatePackOrder(mAuthToken, PackOrder)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.UpdatePackOrder(mAuthToken, PackOrder)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' QtyToAdd arrives as a string and is converted with CInt. "3" gives 3, and "2.5" gives 2
    ''' because CInt rounds halves to even. Non-numeric text throws inside the Try, which aborts the
    ''' client, signals a reconnect and leaves the pre-filled NotAuthorized reply.
    ''' </summary>
    Public Function AddItemsToCart(ByVal GSI As GalaxyShipmentItem, ByVal CartID As String, ByVal UserID As String, ByVal QtyToAdd As String, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.AddItemsToCart(mAuthToken, GSI, CartID, UserID, CInt(QtyToAdd))
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.AddItemsToCart(mAuthToken, GSI, CartID, UserID, CInt(QtyToAdd))
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        ' An empty or whitespace cart ID forces a FailedToAddItemToCart error after the call, even
        ' over a successful reply, so the method returns False.
        If (String.IsNullOrWhiteSpace(CartID)) Then
            reply.SetError(ErrorCode.FailedToAddItemToCart, My.Resources.ERR_CART_FAILED_TO_ADD_ITEM)
        End If

        Return (Not reply.IsError)
    End Function

    Public Function CancelPackOrder(ByVal PackOrder As GalaxyOrder, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.CancelPackOrder(mAuthToken, PackOrder)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.CancelPackOrder(mAuthToken, PackOrder)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    Public Function GetBillToShipToAddressBySalesOrderNo(SalesOrderNo As String, ByRef reply As BillToShipToAddressResponse) As Boolean
        reply = New BillToShipToAddressResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.GetBillToShipToAddressesBySalesOrder(mAuthToken, SalesOrderNo)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.GetBillToShipToAddressesBySalesOrder(mAuthToken, SalesOrderNo)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New BillToShipToAddressResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' A Using block disposes the client at the end instead of calling Close explicitly. Otherwise
    ''' it follows the pre-filled-reply pattern.
    ''' </summary>
    Public Function CheckOrderHoldStatus(SOKey As Integer, ByRef reply As HoldStatusResponse) As Boolean
        reply = New HoldStatusResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Using c As New CoreClient(mEndpointName)
            Try
                If (IsAuthorized()) Then
                    reply = c.CheckOrderHoldStatus(mAuthToken, SOKey)
                    If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                        reply = c.CheckOrderHoldStatus(mAuthToken, SOKey)
                    End If
                End If
            Catch ex As Exception
                c.Abort()

                mAuthInfoEvent.Set()
            End Try
        End Using

        If (reply Is Nothing) Then
            reply = New HoldStatusResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Same pre-filled-reply pattern, sending one user activity record to the service.
    ''' </summary>
    Public Function LogUserActivity(Act As UserActivity, ByRef reply As CoreResponse) As Boolean
        reply = New CoreResponse(ErrorCode.NotAuthorized, My.Resources.ERR_NOT_AUTHED)

        Dim c As New CoreClient(mEndpointName)

        Try
            If (IsAuthorized()) Then
                reply = c.LogActivity(mAuthToken, Act)
                If ((reply.ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication())) Then
                    reply = c.LogActivity(mAuthToken, Act)
                End If
            End If

            c.Close()
        Catch ex As Exception
            c.Abort()

            mAuthInfoEvent.Set()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, My.Resources.ERR_DEFAULT)
        End If

        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Only records the flags and signals the worker. The status is sent on the worker's next pass
    ''' once it is connected. The worker also sets this event after each successful authentication,
    ''' so fresh status is pushed right after connecting.
    ''' </summary>
    Sub SetStationStatus(IsEnabled As Boolean, IsRunning As Boolean)
        mStationStatus.IsEnabled = IsEnabled
        mStationStatus.IsRunning = IsRunning

        mStationStatusEvent.Set()
    End Sub
#End Region

    ''' <summary>
    ''' Worker loop. Each pass checks for shutdown, rebuilds the connection when asked, and
    ''' authenticates once the back-off has elapsed while disconnected. While connected it sends any
    ''' pending status. It then sleeps on the event array or until WaitTime, sending a status
    ''' heartbeat when that wait times out.
    ''' </summary>
    Protected Overrides Sub ThreadMain()

        If (True) Then
            mStartTime = DateTime.Now
            mConnectedTime = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))

            ' Any of these handles ends the wait at the bottom of the loop. ShutdownEvent comes
            ' from ThreadManager and is acted on by the check at the top of the next pass.
            Dim EvntHndls = New WaitHandle() {mStationStatusEvent, mConnectEvent, mAuthInfoEvent, ShutdownEvent}

            Dim fShutdown As Boolean = False
            Dim fAuthed As Boolean = False

            ' Starts at 5 s while disconnected. It becomes 15 s on the first pass that finds the
            ' station connected, and nothing in the loop sets it back.
            Dim WaitTime As Integer = CONNECTION_RETRY_INTERVAL_ERROR

            Dim ConnectionStopper As New Stopwatch

            ' Starting at 1 ms makes the first authentication attempt happen on the first pass
            ' after the stopwatch runs past 1 ms.
            mReconnectInterval = 1

            ConnectionStopper.Start()

            Do
                Try
                    ' The 10 ms wait polls for shutdown and also keeps each pass from spinning
                    ' tightly.
                    If (ShutdownEvent.WaitOne(10)) Then
                        fShutdown = True
                    Else
                        ' A rebuild request, from Restart or from any failed call, closes the old
                        ' connection and announces the disconnect. It then opens a new client and
                        ' restarts the back-off timer. The back-off keeps the last interval, so
                        ' after a NotAuthorized failure the new connection waits 60 s before
                        ' authenticating.
                        If (mAuthInfoEvent.WaitOne(0)) Then
                            CloseConnection()
                            mAuthInfoEvent.Reset()

                            RaiseEvent ConnectionStatusChanged(Me, False)

                            mConnection = New CoreClient(mEndpointName)

                            ConnectionStopper = Stopwatch.StartNew
                        End If

                        If (Not IsConnected) Then
                            ' fAuthed turns a lost connection into a single announcement and a
                            ' fresh back-off start, rather than repeating both on every pass.
                            If (fAuthed) Then
                                ConnectionStopper = Stopwatch.StartNew

                                RaiseEvent ConnectionStatusChanged(Me, False)

                                fAuthed = False
                            End If

                            ' Example: after a NotAuthorized failure the interval is 60,000 ms.
                            ' The loop keeps waking every 5 s or on events, but it tries again
                            ' only once the stopwatch passes 60,000.
                            If (ConnectionStopper.ElapsedMilliseconds > mReconnectInterval) Then
                                ' Reset stops the stopwatch at zero. Each failure branch below
                                ' restarts it, while success leaves it stopped until the
                                ' connection is lost.
                                ConnectionStopper.Reset()

                                ' Proceeds when authentication succeeded or the server answered
                                ' with any error other than NoResponse. On NoResponse,
                                ' CheckAuthentication has already requested a rebuild, and only
                                ' the timer is restarted. AuthenticationChanged is raised here on
                                ' every answered attempt, in addition to the change-only raise
                                ' inside CheckAuthentication.
                                If (CheckAuthentication() OrElse (mErrCode <> ErrorCode.NoResponse)) Then
                                    RaiseEvent AuthenticationChanged(Me, mAuth)

                                    If (mAuth.IsError) Then
                                        ' The back-off is chosen by error code.
                                        ' InvalidStationNumber and any unlisted code leave the
                                        ' previous interval in place.
                                        Select Case mAuth.ErrCode
                                            Case ErrorCode.NotAuthorized
                                                mReconnectInterval = CONNECTION_RETRY_INTERVAL_NOT_AUTHORIZED
                                            Case ErrorCode.InvalidActivationKey
                                                mReconnectInterval = CONNECTION_RETRY_INTERVAL_INVALID_ACTIVATION
                                            Case ErrorCode.DatabaseError
                                                mReconnectInterval = CONNECTION_RETRY_INTERVAL_ERROR
                                            Case ErrorCode.ServerFault
                                                mReconnectInterval = CONNECTION_RETRY_INTERVAL_ERROR
                                            Case ErrorCode.InvalidStationNumber

                                        End Select

                                        ConnectionStopper = Stopwatch.StartNew
                                    Else
                                        ' Setting the status event here makes the next pass push
                                        ' the current station status as soon as the connection is
                                        ' up.
                                        fAuthed = True

                                        mStationStatusEvent.Set()

                                        RaiseEvent ConnectionStatusChanged(Me, True)
                                    End If
                                Else
                                    ConnectionStopper = Stopwatch.StartNew
                                End If
                            End If
                        Else
                            ' Pending status from SetStationStatus is sent only while connected.
                            ' Otherwise the event stays set until authentication succeeds.
                            If (mStationStatusEvent.WaitOne(0)) Then
                                mStationStatusEvent.Reset()

                                SendStationStatus()
                            End If

                            WaitTime = CONNECTION_RETRY_INTERVAL_NORMAL
                        End If

                        ' A timeout while connected sends a status heartbeat about every 15 s. A
                        ' signaled event just ends the wait, and the next pass handles it.
                        Select Case WaitHandle.WaitAny(EvntHndls, WaitTime)
                            Case WaitHandle.WaitTimeout
                                If (IsConnected) Then
                                    SendStationStatus()
                                End If
                            Case Else

                        End Select

                    End If
                Catch ex As Exception
                    ' Exceptions are logged and the loop continues, so one failure does not stop
                    ' the worker.
                    AppLogger.LogMsg(LogLevel.FATAL, My.Resources.ERR_SRV_CONNECT_EXEPTION, ex)
                End Try
            Loop Until fShutdown

            ' Logs off and closes the shared connection once shutdown is observed.
            CloseConnection()
        End If
    End Sub

#Region "Send Aux Functions to Server"
    ''' <summary>
    ''' Runs on the worker thread over the shared connection, and only while authorized. If the
    ''' server answers NotAuthorized, it re-authenticates and sends once more. If the call throws,
    ''' it requests a connection rebuild.
    ''' </summary>
    Private Sub SendStationStatus()
        Try
            If (IsAuthorized()) Then
                If (mConnection.SetStationStatus(mAuthToken, mStationStatus).ErrCode = ErrorCode.NotAuthorized) AndAlso (CheckAuthentication()) Then
                    mConnection.SetStationStatus(mAuthToken, mStationStatus)
                End If
            End If
        Catch ex As Exception
            mAuthInfoEvent.Set()
        End Try
    End Sub
#End Region
End Class
