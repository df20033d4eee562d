Imports System.ServiceModel
Imports LogicNP.CryptoLicensing
Imports RenleTro.DataProvider
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class GalaxyTrackCoreUIService
    Implements ICoreUIService
    ''' <summary>
    ''' Every callback channel registered through Subscribe, shared by all service instances, so
    ''' each notification from SystemManager reaches every connected client regardless of which
    ''' instance served the Subscribe call. All access goes through SyncLock on this list.
    ''' </summary>
    Private Shared SubscribedClients As New List(Of ICoreUIServiceEvents)

    ''' <summary>
    ''' The shared constructor runs once, before the first use of the class, and wires the two
    ''' SystemManager events to the shared handlers. Events raised before that point are not
    ''' forwarded to any client.
    ''' </summary>
    Shared Sub New()
        AddHandler SystemManager.StationChanged, AddressOf OnStationChanged
        AddHandler SystemManager.DatabaseConnectionStateChanged, AddressOf OnServiceStateChanged
    End Sub
#Region "Shared Events Handlers"

    ''' <summary>
    ''' Pushes a station event to each subscriber in turn; a failure on one client does not stop
    ''' delivery to the rest.
    ''' </summary>
    Private Shared Sub OnStationChanged(ByVal eventType As StationEventType, ByVal station As StationInfo)
        'Build a list of subscribed clients that are defunct
        Dim DefunctClients As New List(Of ICoreUIServiceEvents)
        ' Callbacks run while the lock is held, so a slow client delays Subscribe, Unsubscribe and
        ' the other handler until its call returns or fails.
        SyncLock SubscribedClients
            For Each subscribedClient In SubscribedClients
                Try
                    ' Failed clients are only collected here, because removing them from
                    ' SubscribedClients inside this For Each would invalidate the enumerator. For
                    ' example, with three subscribers where the second channel has faulted, the
                    ' first and third receive the event and the second is removed after the loop.
                    subscribedClient.StationChanged(eventType, station)
                Catch ex1 As CommunicationException
                    'If it is ant communication related exception, remove client from the subscribed clients 
                    DefunctClients.Add(subscribedClient)
                    AppLogger.LogMsg(LogLevel.Warning, "OnStationChanged removing subscriber: " & vbCrLf & ex1.Message & ex1.StackTrace)
                Catch ex As Exception
                    DefunctClients.Add(subscribedClient)
                    AppLogger.LogMsg(LogLevel.Error, "OnStationStateChanged error: {0}", ex.ToString)
                End Try
            Next
        End SyncLock
        'Lastly, remove defunct clients
        RemoveDefunctClients(DefunctClients)

    End Sub

    ''' <summary>
    ''' Same delivery and cleanup pattern as OnStationChanged, forwarding the database connection
    ''' status instead.
    ''' </summary>
    Private Shared Sub OnServiceStateChanged(ByVal s As ServiceStatus)
        'Build a list of subscribed clients that are defunct
        Dim DefunctClients As New List(Of ICoreUIServiceEvents)
        SyncLock SubscribedClients
            For Each subscribedClient In SubscribedClients
                Try
                    subscribedClient.ServiceStateChanged(s)
                Catch ex1 As CommunicationException
                    'If it is ant communication related exception, remove client from the subscribed clients 
                    DefunctClients.Add(subscribedClient)
                    AppLogger.LogMsg(LogLevel.Warning, "OnServiceStateChanged removing subscriber: " & vbCrLf & "{0}" & vbCrLf & "{1}", ex1.Message, ex1.StackTrace)
                Catch ex As Exception
                    DefunctClients.Add(subscribedClient)
                    AppLogger.LogMsg(LogLevel.Error, "OnServiceStateChanged error: {0}", ex.ToString)
                End Try
            Next
        End SyncLock
        'Lastly, remove defunct clients
        RemoveDefunctClients(DefunctClients)

    End Sub

#End Region


#Region "Published WCF Methods"
    Public Function GetVersion() As String Implements ICoreUIService.GetVersion
        ' Reports the version of the assembly hosting the service, not the client's version.
        Return My.Application.Info.Version.ToString
    End Function

    Public Sub Subscribe() Implements ICoreUIService.Subscribe
        ' GetCallbackChannel returns the duplex callback proxy of the client making this call, so
        ' Subscribe and Unsubscribe only work inside a WCF operation whose contract declares
        ' ICoreUIServiceEvents as its callback.
        Dim clntChannel = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)
        AddSubscriber(clntChannel)
    End Sub

    Public Sub Unsubscribe() Implements ICoreUIService.Unsubscribe
        Dim clntChannel = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)
        ' The channel is matched by equality against the stored list, so only a channel equal to
        ' the one registered earlier is removed.
        RemoveSubscriber(clntChannel)
    End Sub

    Public Function GetAllStations() As System.Collections.Generic.List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Return SystemManager.GetAllStations()
    End Function

    Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
        Return SystemManager.UpdateStationList()
    End Function

    Public Function GetServiceStatuses() As System.Collections.Generic.List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
        Return SystemManager.GetDatabaseStatus()
    End Function
    Public Function GetStationList() As System.Collections.Generic.List(Of StationMaster) Implements ICoreUIService.GetStationList
        Dim StnMasters As System.Collections.Generic.List(Of StationMaster) = Nothing
        ' The list is filled through the ByRef argument. On a False result the method returns
        ' Nothing rather than a partial or empty list, so callers must check for Nothing.
        If Not GalaxyTrackCoreService.GetAllStations(StnMasters) Then
            StnMasters = Nothing
        End If

        Return StnMasters
    End Function
    Public Function InsertStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Return GalaxyTrackCoreService.InsertStation(StnMaster)
    End Function
    Public Function UpdateStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Return GalaxyTrackCoreService.UpdateStation(StnMaster)
    End Function
    Public Function DeleteStation(LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
        Return GalaxyTrackCoreService.DeleteStation(LineNumber)
    End Function

    Public Function GetUserList() As UserListResponse Implements ICoreUIService.GetUserList
        Return GalaxyTrackCoreService.GetAllUsers()
    End Function
    Public Function UpdateUser(User As UserRecord) As Boolean Implements ICoreUIService.UpdateUser
        Return GalaxyTrackCoreService.EditUser(User)
    End Function
    Public Function InsertUser(User As UserRecord) As Boolean Implements ICoreUIService.InsertUser
        Return GalaxyTrackCoreService.AddUser(User)
    End Function
    Public Function DeleteUser(User As UserRecord) As Boolean Implements ICoreUIService.DeleteUser
        Return GalaxyTrackCoreService.DeleteUser(User)
    End Function

    Public Function GetSalesOrder(SONumber As String) As SalesOrderResponse Implements ICoreUIService.GetSalesOrder
        Return GalaxyTrackCoreService.GetSageSalesOrder(SONumber)
    End Function
    ''' <summary>
    ''' Passes the key, the order number and the requesting user straight through to the core
    ''' service, which decides whether the delete succeeds.
    ''' </summary>
    Public Function DeleteSalesOrder(SOKey As Integer, SONumber As String, User As UserRecord) As Boolean _
        Implements ICoreUIService.DeleteSalesOrder
        Return GalaxyTrackCoreService.DeleteSalesOrder(SOKey, SONumber, User)
    End Function

    Public Function BackOrderSalesOrder(SONumber As String) As Boolean Implements ICoreUIService.BackOrderSalesOrder
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Filtering by priority and status is done entirely by the core service.
    ''' </summary>
    Public Function GetSalesOrders(OrderType As SageShipPriority,
                                   OrderStatus As SalesOrderStatus) As SalesOrderListResponse _
        Implements ICoreUIService.GetSalesOrders
        Return GalaxyTrackCoreService.GetSalesOrders(OrderType, OrderStatus)
    End Function

    Public Function GetCustomerEmailList() As CustomerEmailListResponse Implements ICoreUIService.GetCustomerEmailList
        Return GalaxyTrackCoreService.GetCustomerEmailList()
    End Function
    Public Function UpdateCustomerEmail(CustRec As CustomerEmailRecord) As Boolean _
        Implements ICoreUIService.UpdateCustomerEmail
        Return GalaxyTrackCoreService.StoreCustomerEmail(CustRec)
    End Function
    Public Function CreateCustomerEmail(CustRec As CustomerEmailRecord) As Boolean _
        Implements ICoreUIService.CreateCustomerEmail
        Return GalaxyTrackCoreService.InsertCustomerEmail(CustRec)

    End Function
    Public Function DeleteCustomerEmail(CustRec As CustomerEmailRecord) As Boolean _
        Implements ICoreUIService.DeleteCustomerEmail
        Return GalaxyTrackCoreService.DeleteCustomerEmail(CustRec)
    End Function
    ''' <summary>
    ''' AesIV and AesKey are shared by GetSMTPServerSettings and UpdateSMTPServerSettings, so a
    ''' stored password can only be read back with the same key and IV that wrote it.
    ''' </summary>
    Private Shared ReadOnly AesIV As Byte() = New Byte(15) {}
    Private Shared ReadOnly AesKey As Byte() = New Byte(31) {}
    Public Function GetSMTPServerSettings() As SMTPSettingsResponse _
        Implements ICoreUIService.GetSMTPServerSettings

        ' The stored password is Base64 text of AES ciphertext. It is decoded and decrypted here,
        ' and Convert.FromBase64String throws a FormatException if the configured value is not
        ' valid Base64.
        Dim pwd As String = RenleTro.Utility.Security.DecryptStringAES(
            Convert.FromBase64String(App.Configuration.SMTPPassword), AesKey, AesIV)
        ' The decrypted password is returned in plain text inside SMTPInfo.
        Dim info = New SMTPInfo(App.Configuration.SMTPServer,
                                App.Configuration.SMTPPort,
                                App.Configuration.SMTPUserName,
                                pwd
                                )
        Return New SMTPSettingsResponse(info)
    End Function

    Public Function UpdateSMTPServerSettings(info As SMTPInfo) As Boolean _
        Implements ICoreUIService.UpdateSMTPServerSettings
        App.Configuration.SMTPServer = info.SMTPServer
        App.Configuration.SMTPPort = info.SMTPPort
        App.Configuration.SMTPUserName = info.SMTPUserName
        ' The password is stored in the reverse order of the read path: it is encrypted first,
        ' then Base64-encoded.
        App.Configuration.SMTPPassword = Convert.ToBase64String(RenleTro.Utility.Security.EncryptStringAES(info.SMTPPassword, AesKey, AesIV))
        ' The configuration object already holds the new values before Write runs, so if Write
        ' returns False the in-memory settings differ from what was saved.
        Return App.Configuration.Write()

    End Function

    ''' <summary>
    ''' The customer list comes straight from the core service, and any filtering to active
    ''' customers happens there.
    ''' </summary>
    Public Function GetActiveSageCustomerList() As SageCustomerListResponse Implements ICoreUIService.GetActiveSageCustomerList
        Return GalaxyTrackCoreService.GetSageCustomerList()
    End Function
    Public Function GetSageCustomer(CustID As String) As SageCustomerResponse Implements ICoreUIService.GetSageCustomer
        Return GalaxyTrackCoreService.GetSageCustomer(CustID)
    End Function

#End Region

#Region "Manage Subscribers"
    ''' <summary>
    ''' Duplicates are not checked, so a client that calls Subscribe twice receives each event twice
    ''' until both entries are removed. A Nothing channel is silently ignored.
    ''' </summary>
    Private Sub AddSubscriber(ByVal subscriber As ICoreUIServiceEvents)
        SyncLock SubscribedClients
            If subscriber IsNot Nothing Then
                SubscribedClients.Add(subscriber)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' List.Remove deletes only the first matching entry and returns False without throwing when
    ''' the channel is absent, so unsubscribing a channel that was never added leaves the list
    ''' unchanged.
    ''' </summary>
    Private Shared Sub RemoveSubscriber(ByVal subscriber As ICoreUIServiceEvents)
        SyncLock SubscribedClients
            Try
                SubscribedClients.Remove(subscriber)
            Catch ex As Exception
                ' ignore
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs after the notification loop has released the lock. Each RemoveSubscriber call takes the
    ''' lock again on its own, so subscriptions made in between are kept.
    ''' </summary>
    Private Shared Sub RemoveDefunctClients(ByVal defunctClients As List(Of ICoreUIServiceEvents))
        Dim defunctClient As ICoreUIServiceEvents
        ' An empty list skips the loop and the Clear.
        If defunctClients.Count > 0 Then
            For Each defunctClient In defunctClients
                Try
                    RemoveSubscriber(defunctClient)
                Catch ex As Exception
                    ' ignore
                End Try
            Next
            ' Empties the caller's list of defunct clients once all of them have been removed.
            defunctClients.Clear()
        End If
    End Sub
#End Region
End Class
