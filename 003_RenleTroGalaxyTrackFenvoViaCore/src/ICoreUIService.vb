' Defines a duplex WCF contract for station, user, sales order, customer e-mail and SMTP
' administration, none of whose operations take a token. The contract names ICoreUIServiceEvents
' as its callback contract, so a client must supply an object implementing it when it opens a
' duplex-capable channel. Subscribe and Unsubscribe register and release that callback, through
' which the service pushes station changes and service status changes.
Imports System.ServiceModel

''' <summary>
''' CallbackContract requires a duplex-capable binding; a binding without duplex support cannot host
''' this contract.
''' </summary>
<ServiceContract(CallbackContract:=GetType(ICoreUIServiceEvents))>
Public Interface ICoreUIService

    <OperationContract()>
    Function GetVersion() As String


    ''' <summary>
    ''' No argument identifies the client, so the callback target can only come from the channel the
    ''' call arrives on.
    ''' </summary>
    <OperationContract()>
    Sub Subscribe()

    <OperationContract()>
    Sub Unsubscribe()

    ''' <summary>
    ''' Returns StationInfo, the type sent by the StationChanged callback, while GetStationList
    ''' returns StationMaster, the type that insert and update accept.
    ''' </summary>
    <OperationContract()>
    Function GetAllStations() As List(Of StationInfo)

    <OperationContract()>
    Function UpdateStationList() As Boolean

    ''' <summary>
    ''' Returns a list of statuses, whereas the ServiceStateChanged callback delivers one
    ''' ServiceStatus at a time.
    ''' </summary>
    <OperationContract()>
    Function GetServiceStatuses() As List(Of ServiceStatus)

    <OperationContract()>
    Function GetStationList() As List(Of StationMaster)

    <OperationContract()>
    Function UpdateStation(ByVal StnMaster As StationMaster) As Boolean

    <OperationContract()>
    Function InsertStation(ByVal StnMaster As StationMaster) As Boolean

    ''' <summary>
    ''' Stations are deleted by a LineNumber string, while users are deleted by passing the whole
    ''' UserRecord.
    ''' </summary>
    <OperationContract()>
    Function DeleteStation(ByVal LineNumber As String) As Boolean

    <OperationContract()>
    Function GetUserList() As UserListResponse

    <OperationContract()>
    Function UpdateUser(ByVal User As UserRecord) As Boolean

    <OperationContract()>
    Function InsertUser(ByVal User As UserRecord) As Boolean

    <OperationContract()>
    Function DeleteUser(ByVal User As UserRecord) As Boolean


    <OperationContract()>
    Function GetSalesOrder(ByVal SONumber As String) As SalesOrderResponse


    ''' <summary>
    ''' Takes both the integer key and the order number, plus the acting user.
    ''' </summary>
    <OperationContract()>
    Function DeleteSalesOrder(ByVal SOKey As Integer, ByVal SONumber As String, User As UserRecord) As Boolean

    <OperationContract()>
    Function BackOrderSalesOrder(ByVal SONumber As String) As Boolean

    ''' <summary>
    ''' Same filters as ICoreService.GetSalesOrdersToPick, without the AuthToken.
    ''' </summary>
    <OperationContract()>
    Function GetSalesOrders(ByVal OrderType As SageShipPriority, ByVal OrderStatus As SalesOrderStatus) As SalesOrderListResponse


    <OperationContract()>
    Function GetCustomerEmailList() As CustomerEmailListResponse

    <OperationContract()>
    Function UpdateCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

    <OperationContract()>
    Function CreateCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

    <OperationContract()>
    Function DeleteCustomerEmail(ByVal CustRec As CustomerEmailRecord) As Boolean

    <OperationContract()>
    Function GetSageCustomer(ByVal CustID As String) As SageCustomerResponse

    <OperationContract()>
    Function GetActiveSageCustomerList() As SageCustomerListResponse

    <OperationContract()>
    Function GetSMTPServerSettings() As SMTPSettingsResponse

    <OperationContract()>
    Function UpdateSMTPServerSettings(ByVal info As SMTPInfo) As Boolean
End Interface

''' <summary>
''' The callback contract carries no ServiceContract attribute; WCF takes it from the
''' CallbackContract setting on ICoreUIService.
''' </summary>
Public Interface ICoreUIServiceEvents

    ''' <summary>
    ''' IsOneWay means the service does not wait for the client to process the event, and no reply
    ''' or fault comes back from it.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub StationChanged(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)

    ''' <summary>
    ''' The parameter is named DBStatus here and Status in ServiceStateChangedDelegate; only the
    ''' type has to match.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub ServiceStateChanged(ByVal DBStatus As ServiceStatus)

End Interface
