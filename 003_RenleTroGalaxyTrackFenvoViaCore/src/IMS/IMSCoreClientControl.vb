' Keeps a station logged in to an IMS web service from a background loop, and offers blocking
' wrappers for its inventory, item, pallet, location, back-order, alert and activity operations.
' ThreadMain owns the shared client. It rebuilds the client whenever _CloseEvent is set, logs the
' station in with a backoff after failures, raises connection and authentication events, and sends
' the station status on request and on a 15-second poll. Each public wrapper opens its own
' short-lived client but sends the token from that shared login. On a NotAuthorized reply a
' wrapper logs in again once and repeats the call. Restart supplies the endpoint name and serial
' number and, through _CloseEvent, makes the loop rebuild its client; _AuthLock orders logins
' across threads.
Imports System.ServiceModel
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading
Namespace IMS
    ''' <summary>
    ''' Wrapper methods run on whatever thread calls them, while ThreadMain runs the connection
    ''' loop. The two sides share _LoggedIn, _LoggedInToken and the events. A failure in a wrapper
    ''' reaches the loop only by setting _CloseEvent.
    ''' </summary>
    Public Class IMSCoreClientControl
        Inherits ThreadManager
        ''' <summary>
        ''' Milliseconds that ThreadMain waits between passes once a login has succeeded. Each
        ''' timeout while connected resends the station status, so 15000 gives a report every 15
        ''' seconds.
        ''' </summary>
        Private Const IMS_POLL_TIMEOUT = 15000
        ''' <summary>
        ''' Millisecond wait used both as the first pass interval and as the retry delay after a
        ''' DatabaseError or ServerFault login, that is 5 seconds.
        ''' </summary>
        Private Const END_POINT_ERROR_SLEEP_TIME = 5000
        ''' <summary>
        ''' Retry delay after a NotAuthorized login: 60000 ms is one minute.
        ''' </summary>
        Private Const AUTH_NOT_AUTHORIZED_SLEEP = 60000
        ''' <summary>
        ''' Retry delay after an InvalidActivationKey login: 1440000 ms is 24 minutes.
        ''' </summary>
        Private Const LICENSE_ERROR_SLEEP = 1440000
        ''' <summary>
        ''' Compared with the stopwatch's ElapsedMilliseconds. It starts at 1 and keeps whatever
        ''' value the last failed login chose, even after a later successful login.
        ''' </summary>
        Private _ReconnectionTimeout As Integer     ' Base timeout for connection attempts
        ''' <summary>
        ''' Passed to every IMSCoreClient constructor, both for the shared client and for each
        ''' temporary one. Restart is what sets it.
        ''' </summary>
        Private _EndPointName As String             ' Name of endpoint from the HASP .config file
        ''' <summary>
        ''' Built, logged in, polled and torn down by ThreadMain. The wrappers reach it only through
        ''' AuthenticateStation. Nothing here means there is no connection.
        ''' </summary>
        Private _IMSServiceClient As IMSCoreClient  ' WCF Service Client
        ''' <summary>
        ''' Holds the Base64 text from ScrambleString, not the raw value, and is sent as it stands
        ''' at each login.
        ''' </summary>
        Private _SerialNumber As String             ' Serial Number for this
        ''' <summary>
        ''' Reply from the last answered AuthenticateStation call. Its error state decides both
        ''' IsAuthenticated and IsConnected. It starts as a NotAuthorized response.
        ''' </summary>
        Private _LoggedIn As CoreAuthResponse       ' Login Credentials
        ''' <summary>
        ''' Also held while AuthenticationChanged handlers run, because AuthenticateStation raises
        ''' that event inside the lock.
        ''' </summary>
        Private ReadOnly _AuthLock As New Object    ' Serializes station logins
        ''' <summary>
        ''' Copied from _LoggedIn by AuthenticateStation and sent with every wrapper request;
        ''' KillIMSClient clears it.
        ''' </summary>
        Private _LoggedInToken As String              ' Login Token
        ''' <summary>
        ''' Written by the login path, either from the login reply or as NoResponse when the login
        ''' call throws. The wrappers here leave it unchanged.
        ''' </summary>
        Private _LastErrorCode As ErrorCode 'Last error reported by the server
        Private _LastErrorMessage As String
        ''' <summary>
        ''' Sent with each station login, so a change takes effect at the next AuthenticateStation
        ''' call.
        ''' </summary>
        Private _UsrRecord As UserRecord
        ''' <summary>
        ''' Set once when ThreadMain starts, not at each login, so UpTime measures how long the loop
        ''' has run.
        ''' </summary>
        Private _LoginTime As Date 'Login time for the login
        Private _LastACKTime As Date 'Last response from the station

        ''' <summary>
        ''' Enabled and running flags that SetStationStatus fills in and RequestStationStatus sends.
        ''' The same instance is reused for every report.
        ''' </summary>
        Private _CurrentStationStatus As StationStatus

        ' Events
        Private _CloseEvent As ManualResetEvent
        Private _RestartEvent As ManualResetEvent
        ''' <summary>
        ''' Set by SetStationStatus and after each successful login. ThreadMain resets it and sends
        ''' the status only while connected, so while disconnected it stays set.
        ''' </summary>
        Private _IMSStatusRequestedEvent As ManualResetEvent


        ' Connection Status
        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

        ' Authentication Status
        Public Event AuthenticationChanged As AuthenticationChangedDelegate

        ''' <summary>
        ''' Starts signed out: the events and state that Restart and the worker thread use.
        ''' </summary>
        Public Sub New()
            ' A NotAuthorized starting response makes IsAuthenticated False, so every wrapper
            ' returns a NotAuthorized reply until the loop has logged in. All three events start
            ' unsignalled.
            _LoggedIn = New CoreAuthResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)
            _CurrentStationStatus = New StationStatus()
            _CloseEvent = New ManualResetEvent(False)
            _RestartEvent = New ManualResetEvent(False)
            _IMSStatusRequestedEvent = New ManualResetEvent(False)
        End Sub

        ' Restart Method
        Public Sub Restart(EndPointName As String, SerialNumber As String)
            ' Takes effect on ThreadMain's next pass. Setting _CloseEvent makes the loop log off
            ' and discard the current client, then build a new one from this endpoint name. It
            ' logs in with this serial once _ReconnectionTimeout has passed.
            _EndPointName = EndPointName
            _SerialNumber = ScrambleString(SerialNumber)
            _CloseEvent.Set()
        End Sub

        ' Returns true if a connection has been established
        Public ReadOnly Property IsConnected() As Boolean
            Get
                ' Needs all three: a shared client, a channel in the Opened state and a successful
                ' login. A client rebuilt after _CloseEvent counts as disconnected until its
                ' channel reports Opened. KillIMSClient setting the field to Nothing is what drops
                ' this to False.
                Return (_IMSServiceClient IsNot Nothing AndAlso _IMSServiceClient.State = CommunicationState.Opened AndAlso _LoggedIn IsNot Nothing AndAlso Not _LoggedIn.IsError)
            End Get
        End Property

        ''' <summary>
        ''' Measured from _LoginTime, which ThreadMain sets when it starts. Read before then, it
        ''' counts from Date's default value.
        ''' </summary>
        Public ReadOnly Property UpTime() As TimeSpan
            Get
                Return DateTime.Now - _LoginTime
            End Get
        End Property

        ''' <summary>
        ''' Error code from the latest station login attempt, or NoResponse if that attempt threw.
        ''' </summary>
        Public ReadOnly Property LastErrorCode As ErrorCode
            Get
                Return _LastErrorCode
            End Get
        End Property

        ''' <summary>
        ''' Matching message: the server's ErrMsg, or the exception text when the login call threw.
        ''' </summary>
        Public ReadOnly Property LastErrorMessage As String
            Get
                Return _LastErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' AuthenticateStation reads this at call time, so a new value is sent at the next station
        ''' login.
        ''' </summary>
        Public Property UsrRecord() As UserRecord
            Get
                Return _UsrRecord
            End Get
            Set(value As UserRecord)
                _UsrRecord = value
            End Set
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "IMS Core Client Control Thread"
            End Get
        End Property

        ''' <summary>
        ''' Retrieves all users from the IMSDE
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllUsers(ByRef reply As UserListResponse) As Boolean
            ' Every wrapper below follows the same pattern. Each call gets a new IMSCoreClient,
            ' disposed by Using, while the token comes from the shared station login. A
            ' NotAuthorized reply triggers one AuthenticateStation and one retry. If that retry
            ' throws, reply keeps the first NotAuthorized reply. An exception aborts only the
            ' temporary client. GetUserList takes no token, so here the login only decides whether
            ' the call is made. This wrapper does not set _CloseEvent on failure.
            reply = Nothing


            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.GetUserList

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.GetUserList

                        End If
                    Else
                        reply = New UserListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            ' Reached with Nothing when the call threw before any reply arrived. After this,
            ' callers always get a reply object, with ServerFault marking the local failure.
            If reply Is Nothing Then
                reply = New UserListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' Returns True if at least one response in the list is not an error; for example,
        ''' [NotAuthorized, OK] gives True. Only reply(0) is checked for NotAuthorized before the
        ''' retry. An empty list makes reply(0) throw, the catch absorbs it, and the empty list then
        ''' gives False. A Nothing list also throws there and becomes a one-item ServerFault list.
        ''' </summary>
        Public Function RetrieveInventoryWithPalletLocationByItemID(ItemIDs As List(Of String), ByRef reply As List(Of InventoryWithPalletLocationListResponse)) As Boolean
            reply = Nothing


            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveInventoryWithPalletLocationByItemId(_LoggedInToken, ItemIDs)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply(0).ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveInventoryWithPalletLocationByItemId(_LoggedInToken, ItemIDs)

                        End If
                    Else
                        reply = New List(Of InventoryWithPalletLocationListResponse) From {New InventoryWithPalletLocationListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)}

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New List(Of InventoryWithPalletLocationListResponse) From {New InventoryWithPalletLocationListResponse(ErrorCode.ServerFault, NO_RESPONSE)}
            End If

            For Each resp In reply
                If Not resp.IsError Then Return True
            Next
            Return False
        End Function


        ''' <summary>
        ''' Sends the slot ID and goal string with the token. As in GetAllUsers, a call that throws
        ''' only aborts the temporary client and leaves the shared one in place.
        ''' </summary>
        Public Function RetrieveLocData(sentSlotID As String, RetrieveGoal As String, ByRef reply As LocationListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveLocData(_LoggedInToken, sentSlotID, RetrieveGoal)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveLocData(_LoggedInToken, sentSlotID, RetrieveGoal)

                        End If
                    Else
                        reply = New LocationListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New LocationListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' From here most wrappers also set _CloseEvent when the call throws. ThreadMain then logs
        ''' the station off, drops the shared client and logs in again.
        ''' </summary>
        Public Function RetrieveItemData(SentItemID As String, RetrieveGoal As String, ByRef reply As ProductItemListResponse) As Boolean
            ' Looks up an item by ID and goal. The local failure cases use the reply type's own
            ' NotAuthorized and ServerFault constructors, so callers check reply.IsError the same
            ' way whichever path produced the reply.
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveItemData(_LoggedInToken, SentItemID, RetrieveGoal)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveItemData(_LoggedInToken, SentItemID, RetrieveGoal)

                        End If
                    Else
                        reply = New ProductItemListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    ' Also makes ThreadMain tear down and rebuild the shared station client.
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New ProductItemListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Pallet receipt lookup by pallet ID. False covers a server error, a missing login and a
        ''' thrown call, and reply.ErrCode tells them apart: NotAuthorized or ServerFault for the
        ''' local cases.
        ''' </summary>
        Public Function RetrieveReceiptData(SentPalletID As String, ByRef reply As PalletReceiptListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveReceiptData(_LoggedInToken, SentPalletID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveReceiptData(_LoggedInToken, SentPalletID)

                        End If
                    Else
                        reply = New PalletReceiptListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New PalletReceiptListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' SentID and SearchCriteria go to the server unchanged on both the first call and the
        ''' retry.
        ''' </summary>
        Public Function RetrievePalletLocData(SentID As String, SearchCriteria As String, ByRef reply As PalletLocationListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrievePalletLocData(_LoggedInToken, SentID, SearchCriteria)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrievePalletLocData(_LoggedInToken, SentID, SearchCriteria)

                        End If
                    Else
                        reply = New PalletLocationListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New PalletLocationListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Sends only the token and returns the same reply type as RetrievePalletLocData, so one
        ''' handling path serves both.
        ''' </summary>
        Public Function RetrievePalletLocHistData(ByRef reply As PalletLocationListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrievePalletLocHistData(_LoggedInToken)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrievePalletLocHistData(_LoggedInToken)

                        End If
                    Else
                        reply = New PalletLocationListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New PalletLocationListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' Inventory lookup by pallet ID and BIN location, both passed through as given.
        ''' </summary>
        Public Function RetrieveInventoryData(SentPalletID As String, SentBINLocation As String, ByRef reply As InventoryListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveInventoryData(_LoggedInToken, SentPalletID, SentBINLocation)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveInventoryData(_LoggedInToken, SentPalletID, SentBINLocation)

                        End If
                    Else
                        reply = New InventoryListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New InventoryListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Sends the ID, both dates and the goal string. No range check happens here, so an end
        ''' date before the begin date goes to the server unchanged.
        ''' </summary>
        Public Function RetrieveIMSActivityRecord(SentID As String, sentBeginDate As Date, sentEndDate As Date, RetrieveGoal As String, ByRef reply As IMSActivityRecordListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveIMSActivityRecord(_LoggedInToken, SentID, sentBeginDate, sentEndDate, RetrieveGoal)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveIMSActivityRecord(_LoggedInToken, SentID, sentBeginDate, sentEndDate, RetrieveGoal)

                        End If
                    Else
                        reply = New IMSActivityRecordListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New IMSActivityRecordListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' Posts ActData with the token. A thrown call also sets _CloseEvent, so a failed insert
        ''' makes ThreadMain rebuild the shared client and log in again.
        ''' </summary>
        Public Function InsertIMSActivityRecord(ActData As IMSActivityRecord, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertIMSActivityRecord(_LoggedInToken, ActData)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertIMSActivityRecord(_LoggedInToken, ActData)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' Fetches one inventory record by SentPK and returns a single InventoryResponse rather
        ''' than a list.
        ''' </summary>
        Public Function RetrieveRowVerData(SentPK As String, ByRef reply As InventoryResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.RetrieveRowVerData(_LoggedInToken, SentPK)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.RetrieveRowVerData(_LoggedInToken, SentPK)

                        End If
                    Else
                        reply = New InventoryResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New InventoryResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Creates a slot location. The same SlotLocation object is sent again on the retry.
        ''' </summary>
        Public Function InsertSlotLocation(Slot As SlotLocation, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertSlotLocation(_LoggedInToken, Slot)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertSlotLocation(_LoggedInToken, Slot)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Marked Obsolete, so each use compiles with a warning naming CreateItemMaster. Otherwise
        ''' it behaves like the other insert wrappers.
        ''' </summary>
        <Obsolete("Use CreateItemMaster")>
        Public Function InsertItemData(Item As ProductItem, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertItemData(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertItemData(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Inserts a pallet receipt. A thrown call here also forces the shared station client to be
        ''' rebuilt through _CloseEvent.
        ''' </summary>
        Public Function InsertPalletReceipt(Pallet As PalletReceipt, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertPalletReceipt(_LoggedInToken, Pallet)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertPalletReceipt(_LoggedInToken, Pallet)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' IsHistorical is forwarded unchanged as the server call's third argument, next to the
        ''' pallet.
        ''' </summary>
        Public Function InsertPalletLocation(Pallet As PalletLocation, IsHistorical As Boolean, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertPalletLocation(_LoggedInToken, Pallet, IsHistorical)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertPalletLocation(_LoggedInToken, Pallet, IsHistorical)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Sends a ProductItem to the server's InsertItemUMData, the same object type that
        ''' InsertItemData and UpdateItemData take.
        ''' </summary>
        Public Function InsertItemUMData(Item As ProductItem, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertItemUMData(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertItemUMData(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Inserts an Inventory record. UpdateInventoryData and TransferInventoryData take the same
        ''' type.
        ''' </summary>
        Public Function InsertInventoryData(Item As Inventory, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.InsertInventoryData(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.InsertInventoryData(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Updates a slot location and mirrors InsertSlotLocation, including the _CloseEvent on
        ''' failure.
        ''' </summary>
        Public Function UpdateSlotLocation(Slot As SlotLocation, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdateSlotLocation(_LoggedInToken, Slot)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdateSlotLocation(_LoggedInToken, Slot)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Updates an item from a ProductItem, with the same retry and failure handling as the
        ''' insert.
        ''' </summary>
        Public Function UpdateItemData(Item As ProductItem, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdateItemData(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdateItemData(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Updates a pallet receipt. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function UpdatePalletReceipt(Pallet As PalletReceipt, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdatePalletReceipt(_LoggedInToken, Pallet)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdatePalletReceipt(_LoggedInToken, Pallet)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' reportEdit is passed through to the server as the third argument on both the first call
        ''' and the retry.
        ''' </summary>
        Public Function UpdatePalletLocation(Pallet As PalletLocation, reportEdit As Boolean, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdatePalletLocation(_LoggedInToken, Pallet, reportEdit)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdatePalletLocation(_LoggedInToken, Pallet, reportEdit)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' Updates an Inventory record. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function UpdateInventoryData(Item As Inventory, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdateInventoryData(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdateInventoryData(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Deletes a location by ID. Like DeleteItemUnitMeasure, and unlike the other deletes here,
        ''' a thrown call does not set _CloseEvent.
        ''' </summary>
        Public Function DeleteLocData(SentLocID As String, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeleteLocData(_LoggedInToken, SentLocID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeleteLocData(_LoggedInToken, SentLocID)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Deletes an item by ID. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function DeleteItemData(ItemID As String, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeleteItemData(_LoggedInToken, ItemID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeleteItemData(_LoggedInToken, ItemID)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Deletes a pallet receipt by pallet ID. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function DeletePalletReceipt(PalletID As String, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeletePalletReceipt(_LoggedInToken, PalletID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeletePalletReceipt(_LoggedInToken, PalletID)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' Timestamp is the only argument besides the token, and it is sent as a Date value without
        ''' any check here.
        ''' </summary>
        Public Function DeletePalletHist(Timestamp As Date, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeletePalletHist(_LoggedInToken, Timestamp)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeletePalletHist(_LoggedInToken, Timestamp)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Sends both Inventory records in one request, so this client never splits the transfer
        ''' into two calls. The retry resends the pair together.
        ''' </summary>
        Public Function TransferInventoryData(removedInvItem As Inventory, incInvItem As Inventory, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.TransferInventoryData(_LoggedInToken, removedInvItem, incInvItem)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.TransferInventoryData(_LoggedInToken, removedInvItem, incInvItem)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Deletes by a Long key. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function DeleteItemInventoryRecord(imKey As Long, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeleteItemInventoryRecord(_LoggedInToken, imKey)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeleteItemInventoryRecord(_LoggedInToken, imKey)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Creates an item master, the method named by InsertItemData's Obsolete attribute.
        ''' </summary>
        Public Function CreateItemMaster(Item As ItemMaster, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.CreateItemMaster(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.CreateItemMaster(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' Returns a single item master for the ID in an ItemMasterResponse.
        ''' </summary>
        Public Function ReadItemMaster(ItemID As String, ByRef reply As ItemMasterResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.ReadItemMaster(_LoggedInToken, ItemID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.ReadItemMaster(_LoggedInToken, ItemID)

                        End If
                    Else
                        reply = New ItemMasterResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New ItemMasterResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Sends only the token, and all item masters come back in one list response.
        ''' </summary>
        Public Function ReadAllItemMasters(ByRef reply As ItemMasterListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.ReadAllItemMasters(_LoggedInToken)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.ReadAllItemMasters(_LoggedInToken)

                        End If
                    Else
                        reply = New ItemMasterListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New ItemMasterListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Updates an item master. A thrown call sets _CloseEvent.
        ''' </summary>
        Public Function UpdateItemMaster(Item As ItemMaster, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdateItemMaster(_LoggedInToken, Item)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdateItemMaster(_LoggedInToken, Item)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' Creates an item unit measure. A thrown call does not set _CloseEvent, so the shared
        ''' client is kept.
        ''' </summary>
        Public Function CreateItemUnitMeasure(ItemUM As ItemUnitMeasure, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.CreateItemUnitMeasure(_LoggedInToken, ItemUM)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.CreateItemUnitMeasure(_LoggedInToken, ItemUM)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Lists unit measures for an item ID. There is no _CloseEvent on failure.
        ''' </summary>
        Public Function ReadItemUnitMeasuresByItemID(ItemID As String, ByRef reply As ItemUnitMeasureListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.ReadItemUnitMeasuresByItemId(_LoggedInToken, ItemID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.ReadItemUnitMeasuresByItemId(_LoggedInToken, ItemID)

                        End If
                    Else
                        reply = New ItemUnitMeasureListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New ItemUnitMeasureListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Unlike create, read and delete for the same type, a thrown call here sets _CloseEvent.
        ''' </summary>
        Public Function UpdateItemUnitMeasure(ItemUM As ItemUnitMeasure, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.UpdateItemUnitMeasure(_LoggedInToken, ItemUM)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.UpdateItemUnitMeasure(_LoggedInToken, ItemUM)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function


        ''' <summary>
        ''' Deletes a unit measure by Long key. There is no _CloseEvent on failure.
        ''' </summary>
        Public Function DeleteItemUnitMeasure(umKey As Long, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.DeleteItemUnitMeasure(_LoggedInToken, umKey)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.DeleteItemUnitMeasure(_LoggedInToken, umKey)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function
        ''' <summary>
        ''' Passes the EmailAlertObservation to the server's SendEmailAlert. A failure leaves the
        ''' shared client in place.
        ''' </summary>
        Public Function SendEmailAlert(AlertObs As EmailAlertObservation, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.SendEmailAlert(_LoggedInToken, AlertObs)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.SendEmailAlert(_LoggedInToken, AlertObs)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Back orders for one item ID. There is no _CloseEvent on failure.
        ''' </summary>
        Public Function GetBackOrdersByItemId(ItemID As String, ByRef reply As BackOrderItemListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.GetBackOrdersByItemId(_LoggedInToken, ItemID)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.GetBackOrdersByItemId(_LoggedInToken, ItemID)

                        End If
                    Else
                        reply = New BackOrderItemListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New BackOrderItemListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Current back-order items, sending the token only.
        ''' </summary>
        Public Function GetCurrentBackOrderItems(ByRef reply As BackOrderItemListResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.GetCurrentBackOrderItems(_LoggedInToken)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.GetCurrentBackOrderItems(_LoggedInToken)

                        End If
                    Else
                        reply = New BackOrderItemListResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New BackOrderItemListResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' SOKey is passed through to the server as an Integer. There is no _CloseEvent on failure.
        ''' </summary>
        Public Function SetBackOrdertoPickState(SOKey As Integer, ByRef reply As CoreResponse) As Boolean
            reply = Nothing

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.SetBackOrdertoPickState(_LoggedInToken, SOKey)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.SetBackOrdertoPickState(_LoggedInToken, SOKey)

                        End If
                    Else
                        reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Differs from the others: reply starts as NotAuthorized instead of Nothing, so the
        ''' not-logged-in case needs no Else branch. A call that throws before any reply therefore
        ''' returns NotAuthorized rather than ServerFault. The Nothing check below only catches a
        ''' server that answers with Nothing.
        ''' </summary>
        Public Function LogUserActivity(Act As UserActivity, ByRef reply As CoreResponse) As Boolean
            reply = New CoreResponse(ErrorCode.NotAuthorized, NOT_AUTHORIZED)

            Using tmpClient As New IMSCoreClient(_EndPointName)

                Try
                    If IsAuthenticated() Then
                        reply = tmpClient.LogActivity(_LoggedInToken, Act)

                        ' Check to see if this user was de-authorized (Forced Log-off)
                        If reply.ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                            reply = tmpClient.LogActivity(_LoggedInToken, Act)

                        End If
                    End If

                Catch ex As Exception
                    tmpClient.Abort()
                    _CloseEvent.Set()
                End Try

            End Using

            If reply Is Nothing Then
                reply = New CoreResponse(ErrorCode.ServerFault, NO_RESPONSE)
            End If

            Return Not reply.IsError
        End Function

        ''' <summary>
        ''' Stores both flags in the shared status object and wakes ThreadMain through the status
        ''' event. The report goes out on the loop's next pass if connected, otherwise after the
        ''' next successful login. Returns without waiting for the send.
        ''' </summary>
        Public Sub SetStationStatus(IsEnabled As Boolean, IsRunning As Boolean)
            _CurrentStationStatus.IsEnabled = IsEnabled
            _CurrentStationStatus.IsRunning = IsRunning
            _IMSStatusRequestedEvent.Set()
        End Sub

        ''' <summary>
        ''' Main Thread Method
        ''' </summary>
        ''' <remarks>Provides the logic to establish the connection to the server</remarks>
        Protected Overrides Sub ThreadMain()
            ' Main Process Thread
            Dim Shutdown As Boolean = False 'Shut-down flag
            ' Remembers whether the previous pass was connected, so ConnectionStatusChanged(False)
            ' fires once per drop rather than on every pass.
            Dim WasConnected As Boolean = False 'Helper variable to determine a connection status change


            ' Connection Monitor Variables
            Dim localTimeoutCounter As Integer = END_POINT_ERROR_SLEEP_TIME 'Sleep Timer
            ' Times the gap since the last failed attempt or drop; a login is tried once
            ' ElapsedMilliseconds exceeds _ReconnectionTimeout. localTimeoutCounter, the WaitAny
            ' timeout, starts at 5000 ms and becomes 15000 after the first connected pass.
            Dim localElapsedTimer As New Stopwatch


            _LoginTime = DateTime.Now
            _LastACKTime = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))

            ' VB array bounds are inclusive, so (3) gives four slots, one per event below. WaitAny
            ' returns the index of the event that fired.
            Dim ThreadWaitEvent(3) As WaitHandle

            'Events
            ThreadWaitEvent(0) = _IMSStatusRequestedEvent
            ThreadWaitEvent(1) = _RestartEvent
            ThreadWaitEvent(2) = _CloseEvent
            ThreadWaitEvent(3) = ShutdownEvent

            ' 1 ms lets the very first pass try a login at once, since the 10 ms shutdown wait
            ' alone makes the elapsed time exceed it.
            _ReconnectionTimeout = 1
            localElapsedTimer.Start()

            Dim Result As Integer

            Do
                Try
                    ' Check to see if a shutdown has been initiated
                    If Me.ShutdownEvent.WaitOne(10, False) = True Then
                        ' Ends the loop after this pass, and KillIMSClient below then logs the
                        ' station off.
                        Shutdown = True
                    Else

                        ' Restart Event Set?
                        If _CloseEvent.WaitOne(0, False) = True Then

                            ' Clean up the WCF Service endpoint
                            KillIMSClient()
                            ' Reset before the new client is built. Left set, it would make
                            ' WaitAny return at once and tear the new client down again on the
                            ' next pass.
                            _CloseEvent.Reset()
                            ' Raised even if no connection had been made. WasConnected is left
                            ' unchanged, so the disconnected branch may report False once more.
                            RaiseEvent ConnectionStatusChanged(Me, False)

                            ' The new client is not logged in. The disconnected branch below logs
                            ' it in once the reconnect timer allows.
                            _IMSServiceClient = New IMSCoreClient(_EndPointName)

                            ' Restarting the timer makes the login on the rebuilt client wait a
                            ' full _ReconnectionTimeout; after a NotAuthorized login that is 60000
                            ' ms.
                            localElapsedTimer = Stopwatch.StartNew

                        End If

                        ' Connection Active?
                        If Not IsConnected Then

                            ' No Connection so let us start over and try to reconnect
                            If WasConnected = True Then
                                ' The timer was stopped by Reset at the last successful login.
                                ' Without restarting it here, the elapsed time would stay 0 and no
                                ' new login would be tried.
                                localElapsedTimer = Stopwatch.StartNew
                                RaiseEvent ConnectionStatusChanged(Me, False)
                                WasConnected = False
                            End If

                            ' Worked example: after a ServerFault login _ReconnectionTimeout is
                            ' 5000, so passes skip the login until more than 5000 ms have passed
                            ' since the failure.
                            If localElapsedTimer.ElapsedMilliseconds > _ReconnectionTimeout Then
                                ' Stops and zeroes the timer. Each branch below starts it again,
                                ' except the successful login, whose timer is restarted when the
                                ' connection later drops.
                                localElapsedTimer.Reset()
                                ' Taken when AuthenticateStation threw. In that case it has
                                ' set _CloseEvent, and the next pass builds a fresh client first.
                                If Not AuthenticateStation() AndAlso _LastErrorCode = ErrorCode.NoResponse Then


                                    ' Retries after the same _ReconnectionTimeout as before, and
                                    ' no AuthenticationChanged is raised from this path.
                                    localElapsedTimer = Stopwatch.StartNew
                                Else
                                    ' Raised for every answered attempt, on top of the change-only
                                    ' raise inside AuthenticateStation, so a handler can see the
                                    ' same state twice.
                                    RaiseEvent AuthenticationChanged(Me, _LoggedIn)
                                    If _LoggedIn.IsError Then
                                        ' Sets the backoff for the next attempt.
                                        ' InvalidStationNumber, and any code not listed, keep the
                                        ' previous value.
                                        Select Case _LoggedIn.ErrCode
                                            Case ErrorCode.NotAuthorized
                                                _ReconnectionTimeout = AUTH_NOT_AUTHORIZED_SLEEP
                                            Case ErrorCode.InvalidActivationKey
                                                _ReconnectionTimeout = LICENSE_ERROR_SLEEP
                                            Case ErrorCode.DatabaseError
                                                _ReconnectionTimeout = END_POINT_ERROR_SLEEP_TIME
                                            Case ErrorCode.ServerFault
                                                _ReconnectionTimeout = END_POINT_ERROR_SLEEP_TIME
                                            Case ErrorCode.InvalidStationNumber

                                        End Select
                                        localElapsedTimer = Stopwatch.StartNew
                                    Else
                                        WasConnected = True
                                        ' Makes the first status report go out promptly: WaitAny
                                        ' below returns at once, and the next pass, once
                                        ' connected, sends the status.
                                        _IMSStatusRequestedEvent.Set()
                                        RaiseEvent ConnectionStatusChanged(Me, True)
                                    End If

                                End If

                            End If

                        Else

                            ' The Connection is now active so take care of business
                            If _IMSStatusRequestedEvent.WaitOne(0, False) = True Then
                                ' Reset before sending, so a SetStationStatus call made during the
                                ' send sets the event again and is reported on a later pass.
                                _IMSStatusRequestedEvent.Reset()
                                RequestStationStatus()

                            End If
                            ' Switches the wait to the 15-second poll. The value stays 15000 for
                            ' the rest of the loop, including later disconnected passes.
                            localTimeoutCounter = IMS_POLL_TIMEOUT

                        End If


                        ' Pause the thread for a configured interval time Or until an event Is triggered
                        Result = WaitHandle.WaitAny(ThreadWaitEvent, localTimeoutCounter, False)

                        ' Check to see if the event was triggered
                        Select Case Result

                            ' WaitHandle.WaitTimeout
                            Case 258

                                ' On a plain timeout while connected the status is resent, so a
                                ' connected station reports every 15000 ms even without changes.
                                ' Results 0 to 3 need no action here, because the next pass checks
                                ' each event itself.
                                If IsConnected Then
                                    RequestStationStatus()
                                End If

                        End Select
                    End If


                Catch ex As Exception
                    'Can't have anything unhandled here
                    AppLogger.LogMsg(LogLevel.Normal, "Core Client Control Exception: {0}", ex)
                End Try

            Loop While Shutdown = False

            ' Runs after the loop ends: it logs the station off if still connected and closes the
            ' shared client.
            KillIMSClient()

        End Sub

        ''' <summary>
        ''' Base64 of the UTF-8 bytes; for example, "AB" gives bytes 41 42 and then "QUI=". A
        ''' Nothing input makes GetBytes throw, the error is logged and Nothing is returned, so
        ''' _SerialNumber becomes Nothing.
        ''' </summary>
        Private Function ScrambleString(s As String) As String
            Dim p As String = Nothing
            Try
                p = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(s))
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "IMS_CC_09: String Conversion Error <{0}>. Error Message <{1}>", s, ex.Message)
            End Try

            Return p
        End Function


        ''' <summary>
        ''' Returns true if this client is authenticated with the server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Thread Safe</remarks>
        Private Function IsAuthenticated() As Boolean
            ' Reads _LoggedIn under _AuthLock, so it waits for any login in progress and sees its
            ' result. Unlike IsConnected, it depends only on the last login reply, not on the
            ' channel state.
            SyncLock _AuthLock
                Return (_LoggedIn IsNot Nothing AndAlso Not _LoggedIn.IsError)
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns the error information 
        ''' </summary>
        ''' <param name="response"></param>
        ''' <remarks></remarks>
        Private Sub HandleCoreReply(response As CoreMessage)
            ' Copies the login reply's code and message into the values behind LastErrorCode and
            ' LastErrorMessage; AuthenticateStation calls it after each answered login.
            _LastErrorCode = response.ErrCode
            _LastErrorMessage = response.ErrMsg

        End Sub

        ''' <summary>
        ''' Cleans up the WCF end point
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub KillIMSClient()

            ' Logs off only while the channel is not faulted and the login is valid, since
            ' StationLogOff needs a usable channel and a token. A faulted channel is aborted
            ' instead of closed. Any failure during log-off or Close falls back to Abort, and the
            ' field is set to Nothing in every case. Only ThreadMain calls this.
            Try
                If _IMSServiceClient IsNot Nothing Then

                    If _IMSServiceClient.State <> CommunicationState.Faulted Then
                        If IsConnected Then
                            _IMSServiceClient.StationLogOff(_LoggedInToken)
                        End If

                        _IMSServiceClient.Close()
                    Else
                        _IMSServiceClient.Abort()
                    End If


                End If

            Catch ex As Exception
                _IMSServiceClient.Abort()
            Finally
                _IMSServiceClient = Nothing

            End Try

            ' Cleared whether or not the log-off ran. _LoggedIn is left as it was, and the next
            ' AuthenticateStation writes a new token.
            _LoggedInToken = Nothing

        End Sub

        ''' <summary>
        ''' Authenticates the Station
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function AuthenticateStation() As Boolean
            ' Called by ThreadMain, by RequestStationStatus and by any wrapper that got
            ' NotAuthorized, so it can run on caller threads. It always uses the shared client,
            ' never a wrapper's temporary one. It returns True only when the reply has no error.
            ' If the call throws, _LoggedIn keeps its previous value and False is returned.
            Dim Result As Boolean = False

            Try
                'Track the previous state
                Dim wasAuthenticated As ErrorCode = _LoggedIn.ErrCode

                ' Make sure another thread is not trying to stop us
                SyncLock _AuthLock

                    ' Send off the authenticate message to the end point
                    AppLogger.LogMsg(LogLevel.Debug, "IMS_CC_01: Authenticating the GalaxyTrack IMS with the configured activation key")
                    ' With _IMSServiceClient still Nothing, as before the first Restart, this
                    ' throws, and the catch treats it like a server that did not answer.
                    _LoggedIn = _IMSServiceClient.AuthenticateStation(_SerialNumber, _UsrRecord)
                    AppLogger.LogMsg(LogLevel.Debug, "IMS_CC_01: Authentication response recv. IsError <{0}> ErrMsg <{1}> ErrCode <{2}>", _LoggedIn.IsError, _LoggedIn.ErrMsg, _LoggedIn.ErrCode)

                    ' Update the Token
                    Result = Not _LoggedIn.IsError
                    ' Copied even from an error reply, so a failed login replaces the old token
                    ' with whatever the error reply carries.
                    _LoggedInToken = _LoggedIn.AuthToken

                    ' Convey any error type messages
                    ' Return if authenticated state has changed
                    If wasAuthenticated <> _LoggedIn.ErrCode Then
                        ' Raised while _AuthLock is held, so handlers run on this thread inside
                        ' the lock. The comparison uses ErrCode only, so two successful logins in
                        ' a row raise nothing.
                        RaiseEvent AuthenticationChanged(Me, _LoggedIn)
                    End If
                    HandleCoreReply(_LoggedIn)
                End SyncLock

            Catch ex As Exception

                ' Log the reason we are booting from the hub
                AppLogger.LogMsg(LogLevel.Debug, "IMS_CC_22: IMSClientControlThread Client Thread Exception <{0}>", ex.Message)
                ' NoResponse marks a thrown login, and ThreadMain uses this code to pick its short
                ' retry path.
                _LastErrorCode = ErrorCode.NoResponse
                _LastErrorMessage = ex.Message

                ' Wake up the monitor to try and re-establish the connection
                _CloseEvent.Set()

            End Try

            Return Result
        End Function


        ''' <summary>
        ''' Provides a Method to send the Station Status to the server
        ''' </summary>
        ''' <remarks>
        ''' Reports the current status of the station 
        ''' </remarks>
        Private Sub RequestStationStatus()
            ' Sends the status through the shared client. If the server answers NotAuthorized and
            ' a fresh login succeeds, it sends once more and ignores that second reply. Any
            ' exception, including one from a Nothing client, sets _CloseEvent so ThreadMain
            ' rebuilds the client.
            Try

                ' Check the authentication state
                If IsAuthenticated() AndAlso _IMSServiceClient.SetStationStatus(_LoggedInToken, _CurrentStationStatus).ErrCode = ErrorCode.NotAuthorized AndAlso AuthenticateStation() Then
                    _IMSServiceClient.SetStationStatus(_LoggedInToken, _CurrentStationStatus)
                End If


            Catch ex As Exception
                'Massive Failure
                _CloseEvent.Set()

            End Try

        End Sub

        ''' <summary>
        ''' Handlers receive the full login reply, so they can read ErrCode and ErrMsg from it
        ''' directly.
        ''' </summary>
        Public Delegate Sub AuthenticationChangedDelegate(sender As Object, AuthRsp As CoreAuthResponse)
        ''' <summary>
        ''' IsConnected is False on each drop or rebuild and True after a successful login.
        ''' </summary>
        Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)

    End Class
End Namespace
