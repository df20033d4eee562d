' Wraps the Core service client (CoreUIClient) in shared static methods so the UI can read and
' change stations, users, sales orders, customer email records and SMTP settings. Each method
' builds a new client from the shared callback context and the configured endpoint name, makes one
' service call and closes the client. On an exception it logs through AppLogger with a resource
' message, aborts the client, and returns a failure value to the caller: False, Nothing, or a
' response marked with an error. The Add methods pass their record to private DoInsert helpers,
' and the shared InstanceContext is the only state the class keeps between calls.
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports System.ServiceModel

Public Class DBManager


    ''' <summary>
    ''' One InstanceContext holding a single callback handler is shared by every client this class
    ''' creates, so service callbacks from all calls reach that same handler object.
    ''' </summary>
    Private Shared mContext As InstanceContext = New InstanceContext(New RenleTro.GalaxyTrack.FenvoVia.Core.CoreUICallbackHandler())

    Shared Function GetStationList() As List(Of StationMaster)

        Dim Stations As New List(Of StationMaster)
        Dim Client As CoreUIClient = Nothing

        Try
            ' The client is built inside Try, so a failure while constructing it is also logged;
            ' Client then stays Nothing and the Abort below is skipped.
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            Stations = Client.GetStationList

            ' If Close throws after a successful call, the catch still runs and the list already
            ' received is thrown away.
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_GetStationList, ex)
            ' Abort tears the channel down without the closing handshake, which a faulted channel
            ' cannot complete.
            If Client IsNot Nothing Then Client.Abort()
            ' Nothing signals failure, so callers must treat Nothing differently from an empty
            ' list.
            Stations = Nothing
        End Try

        Return Stations

    End Function

    ''' <summary>
    ''' False comes back both when the service answers False and when the call or Close fails, so
    ''' callers cannot tell the two apart.
    ''' </summary>
    Shared Function UpdateStation(ByVal StnInfo As StationMaster) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.UpdateStation(StnInfo)
            Client.Close()
        Catch ex As Exception
            If Client IsNot Nothing Then Client.Abort()
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_UpdateStation, ex)
        End Try

        Return RetVal

    End Function
    Private Shared Function DoInsertStation(ByVal stnInfo As StationMaster) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.InsertStation(stnInfo)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_AddStation, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    Shared Function DeleteStation(ByVal LineNumber As String) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            ' The station is identified by the LineNumber string alone.
            RetVal = Client.DeleteStation(LineNumber)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_DeleteStation, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    Shared Function AddStation(ByVal StnInfo As StationMaster, ByVal SeqNum As Integer) As Boolean

        Return DoInsertStation(StnInfo)

    End Function
    Shared Function GetUserList() As List(Of UserRecord)

        ' Starting with a new response lets the catch set UserList even when the call never
        ' returned a response.
        Dim RetVal As UserListResponse = New UserListResponse
        Dim Client As CoreUIClient = Nothing

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.GetUserList

            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_GetUserList, ex)
            If Client IsNot Nothing Then Client.Abort()
            ' This discards any list already received when only Close failed, so the caller gets
            ' Nothing for every failure.
            RetVal.UserList = Nothing
        End Try

        Return RetVal.UserList

    End Function

    Shared Function UpdateUser(ByVal UserRec As UserRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.UpdateUser(UserRec)
            Client.Close()
        Catch ex As Exception
            If Client IsNot Nothing Then Client.Abort()
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_UpdateUser, ex)
        End Try

        Return RetVal

    End Function
    Private Shared Function DoInsertUser(ByVal UserRec As UserRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.InsertUser(UserRec)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_AddUserRec, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    Shared Function DeleteUser(ByVal UserRec As UserRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.DeleteUser(UserRec)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_DeleteUser, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    Shared Function AddUser(ByVal UserRec As UserRecord) As Boolean

        Return DoInsertUser(UserRec)

    End Function


    ''' <summary>
    ''' Failures come back as a response carrying an error rather than as Nothing, so callers read
    ''' the response's error state.
    ''' </summary>
    Shared Function GetSalesOrder(ByVal SONumber As String) As SalesOrderResponse

        Dim RetVal As New SalesOrderResponse
        Dim Client As CoreUIClient = Nothing

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.GetSalesOrder(SONumber)

            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_GetOrdHdr, ex)
            If Client IsNot Nothing Then Client.Abort()
            ' If the call returned but Close failed, the error is set on the response that was
            ' received; otherwise it is set on the empty one created above.
            RetVal.SetError(ErrorCode.UnrecoverableError, ex.ToString)
        End Try

        Return RetVal
    End Function

    Shared Function DeleteSalesOrder(ByVal SOKey As Integer, ByVal SONumber As String, ByVal User As UserRecord) As Boolean

        'This function will mark a sales order as deleted
        Dim RetVal As Boolean = False
        Dim Client As CoreUIClient = Nothing

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.DeleteSalesOrder(SOKey, SONumber, User)

            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_DeletingSalesOrder, ex)
            If Client IsNot Nothing Then Client.Abort()
            ' This matters when the service returned True and Close then threw: without this line
            ' the caller would see True for a failed call.
            RetVal = False
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Both filters are passed straight to the service's GetSalesOrders. Failures are logged under
    ''' the same resource message as GetSalesOrder.
    ''' </summary>
    Shared Function GetOpenSalesOrders(ByVal OrderType As SageShipPriority, ByVal OrderStatus As SalesOrderStatus) As SalesOrderListResponse

        Dim RetVal As New SalesOrderListResponse
        Dim Client As CoreUIClient = Nothing

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.GetSalesOrders(OrderType, OrderStatus)

            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_GetOrdHdr, ex)
            If Client IsNot Nothing Then Client.Abort()
            RetVal.SetError(ErrorCode.UnrecoverableError, ex.ToString)
        End Try

        Return RetVal
    End Function

    Shared Function GetAllCustomerEmail() As List(Of CustomerEmailRecord)

        Dim RetVal As New CustomerEmailListResponse()
        ' The client is built before Try, so an exception from its constructor is not caught here
        ' and reaches the caller unlogged. End Using disposes the client on every path.
        Using Client As New CoreUIClient(mContext, App.Configuration.CoreEndpointName)

            Try
                RetVal = Client.GetCustomerEmailList

                Client.Close()

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_GetCustomerEmail, ex)
                Client.Abort()
                ' As with the other list reads, Nothing is the failure value returned to the
                ' caller.
                RetVal.CustEmailList = Nothing
            End Try
        End Using
        Return RetVal.CustEmailList
    End Function

    Shared Function GetActiveSageCustomerList() As List(Of SageCustomer)

        Dim result As New SageCustomerListResponse()
        ' This follows the same Using pattern as GetAllCustomerEmail, including a constructor
        ' failure going to the caller.
        Using Client As New CoreUIClient(mContext, App.Configuration.CoreEndpointName)

            Try
                result = Client.GetActiveSageCustomerList()

                Client.Close()

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, My.Resources.DBMANAGER_GET_SAGE_CUSTOMER_LIST_ERROR_TEXT, ex)
                Client.Abort()
                result.CustomerList = Nothing
            End Try
        End Using
        Return result.CustomerList
    End Function

    ''' <summary>
    ''' The client is aborted before logging here, but the order has no effect on the result, which
    ''' is False on any failure.
    ''' </summary>
    Shared Function UpdateCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.UpdateCustomerEmail(CustRec)
            Client.Close()
        Catch ex As Exception
            If Client IsNot Nothing Then Client.Abort()
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_UpdateCustomerEmail, ex)
        End Try

        Return RetVal

    End Function
    ''' <summary>
    ''' Inserts go through the service's CreateCustomerEmail operation.
    ''' </summary>
    Private Shared Function DoInsertCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.CreateCustomerEmail(CustRec)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBMANAGER_ADD_CUSTOMER_EMAIL_ERROR_TEXT, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    Public Shared Function DeleteCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim RetVal As Boolean = False

        Try
            Client = New CoreUIClient(mContext, App.Configuration.CoreEndpointName)
            RetVal = Client.DeleteCustomerEmail(CustRec)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.DBManager_DeleteCustomerEmail, ex)
            If Client IsNot Nothing Then Client.Abort()
        End Try

        Return RetVal

    End Function
    ''' <summary>
    ''' The result is whatever DoInsertCustomerEmail returns, so False also covers a failed call.
    ''' </summary>
    Shared Function AddCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

        Return DoInsertCustomerEmail(CustRec)

    End Function

    Shared Function GetSMTPServerSettings() As SMTPSettingsResponse
        Dim result As SMTPSettingsResponse = New SMTPSettingsResponse()
        Using Client As New CoreUIClient(mContext, App.Configuration.CoreEndpointName)

            Try
                result = Client.GetSMTPServerSettings()

                Client.Close()

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, My.Resources.DBMANAGER_GET_SMTP_SERVER_SETTINGS_ERROR_TEXT, ex)
                Client.Abort()
                ' result can only be Nothing here if the service returned Nothing and Close then
                ' failed; it is replaced so that SetError has an object to mark.
                If result Is Nothing Then result = New SMTPSettingsResponse()
                result.SetError(ErrorCode.UnrecoverableError, ex.ToString)
            End Try
        End Using
        Return result
    End Function
    Shared Function UpdateSMTPServerSettings(ByVal info As SMTPInfo) As Boolean
        Dim result As Boolean = False
        Using Client As New CoreUIClient(mContext, App.Configuration.CoreEndpointName)

            Try
                result = Client.UpdateSMTPServerSettings(info)

                Client.Close()

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, My.Resources.DBMANAGER_UPDATE_SMTP_SERVER_SETTINGS_ERROR_TEXT, ex)
                ' result is not reset in this catch, so a True already returned by the service is
                ' still returned when only Close fails.
                Client.Abort()
            End Try
        End Using
        Return result
    End Function
End Class
