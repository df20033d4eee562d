' Declares two WCF service contracts: a reporting contract whose queries take no token, and the
' station-facing contract used to pick and pack orders. On ICoreService, every operation except
' GetVersion and AuthenticateStation takes an AuthToken string, so a station signs in before it
' does any work. Picking starts from a sales order number: GetSalesOrdersToPick lists candidates,
' OpenSalesOrderForPicking returns a GalaxyOrder, and that same object is passed back to cancel,
' back-order, pause or update the pick. Packing and cart assignment use an integer ShipKey rather
' than the order number.
Imports System.ServiceModel
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.GS1

''' <summary>
''' None of these operations takes an AuthToken, so, unlike ICoreService, nothing in their
''' signatures ties a call to a signed-in station.
''' </summary>
<ServiceContract()>
Public Interface ICoreReporting

    ''' <summary>
    ''' Gets a list of SOs and their corresponding user activity (status changes, etc)
    ''' </summary>
    ''' <param name="SalesOrderNbr">The sales order number for which to query. Pass a string which is a subset of an actual SO number to get partial query results</param>
    <OperationContract()>
    Function GetUserActivityBySalesOrderNumber(ByVal SalesOrderNbr As String) As UserActivityListResponse

    ''' <summary>
    ''' Returns the same UserActivityListResponse as the other three user-activity queries, so one
    ''' result handler can serve all four.
    ''' </summary>
    <OperationContract()>
    Function GetUserActivityByCustomerNumber(ByVal CustNbr As String, ByVal BeginDate As DateTime, ByVal EndDate As DateTime) As UserActivityListResponse

    <OperationContract()>
    Function GetUserActivityByDateRange(ByVal BeginDate As DateTime, ByVal EndDate As DateTime) As UserActivityListResponse

    <OperationContract()>
    Function GetCurrentBackOrderItems() As BackOrderItemListResponse

    <OperationContract()>
    Function GetCartList() As CartListResponse

    ''' <summary>
    ''' DataField is a free-form string, combined with the same begin/end window as the customer and
    ''' date-range queries.
    ''' </summary>
    <OperationContract()>
    Function GetUserActivityByDataField(ByVal DataField As String, ByVal BeginDate As DateTime, ByVal EndDate As DateTime) As UserActivityListResponse

    ''' <summary>
    ''' This and the two report operations below take report and priority selectors as plain
    ''' Integers and return bare lists instead of a *Response wrapper type.
    ''' </summary>
    <OperationContract()>
    Function GetPickReport(ByVal ReportType As Integer, ByVal ReportDate As Date, ByVal ShippingPriority As Integer) As List(Of PickOrder)

    <OperationContract()>
    Function GetDaysOnBackorderReport(ByVal ReportType As Integer, ByVal ReportDate As DateTime) As List(Of DaysOnBackorderReport)

    <OperationContract()>
    Function GetBOReport(ByVal ReportType As Integer) As List(Of BOReport)

End Interface

''' <summary>
''' Station-side contract; its operation order follows the work flow: sign in, list orders, open and
''' change a pick, handle carts and items, then pack.
''' </summary>
<ServiceContract()>
Public Interface ICoreService

    <OperationContract()>
    Function GetVersion() As String

    ''' <summary>
    ''' UsrRecord is ByRef, so WCF sends it in both directions and the caller receives the user
    ''' record alongside the CoreAuthResponse.
    ''' </summary>
    <OperationContract()>
    Function AuthenticateStation(ByVal ActivationKey As String, ByRef UsrRecord As UserRecord) As CoreAuthResponse

    ''' <summary>
    ''' A Sub without IsOneWay is still request-reply in WCF, so the caller waits for the service to
    ''' finish before returning.
    ''' </summary>
    <OperationContract()>
    Sub StationLogOff(ByVal AuthToken As String)

    <OperationContract()>
    Function GetUserList(ByVal AuthToken As String) As UserListResponse

    <OperationContract()>
    Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse

    ''' <summary>
    ''' Both filters include an ALL member (SageShipPriority.ALL = 0, SalesOrderStatus.ALL = 255)
    ''' next to the specific values.
    ''' </summary>
    <OperationContract()>
    Function GetSalesOrdersToPick(ByVal AuthToken As String, ByVal OrderType As SageShipPriority, ByVal OrderStatus As SalesOrderStatus) As SalesOrderListResponse


    ''' <summary>
    ''' The GalaxyOrder inside the returned response is the object that the four pick operations
    ''' below take back.
    ''' </summary>
    <OperationContract()>
    Function OpenSalesOrderForPicking(ByVal AuthToken As String, ByVal SalesOrderNo As String) As GalaxyOrderResponse

    ''' <summary>
    ''' Unlike the other pick operations, this one also takes the shipment item list and a user
    ''' name, passed separately from the token.
    ''' </summary>
    <OperationContract()>
    Function CancelPickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder, ByVal GSIList As List(Of GalaxyShipmentItem), ByVal userName As String) As CoreResponse

    ''' <summary>
    ''' Parameters written without ByVal, such as PickOrder here, are still passed by value, which
    ''' is the Visual Basic default.
    ''' </summary>
    <OperationContract()>
    Function BackorderPickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse

    <OperationContract()>
    Function PausePickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse

    <OperationContract()>
    Function UpdatePickOrder(ByVal AuthToken As String, Order As GalaxyOrder) As CoreResponse

    <OperationContract()>
    Function LookupCart(ByVal AuthToken As String, ByVal CartID As String) As CartResponse

    ''' <summary>
    ''' Takes the same CartID as LookupCart but returns a list, one cart ID spanning several
    ''' shipments.
    ''' </summary>
    <OperationContract()>
    Function LookupAllShipmentCarts(ByVal AuthToken As String, ByVal CartID As String) As CartListResponse

    ''' <summary>
    ''' ShipKey is the same integer key that OpenSalesOrderForPacking uses, not the sales order
    ''' number used for picking.
    ''' </summary>
    <OperationContract()>
    Function AssignCartToShipment(ByVal AuthToken As String, ByVal CartId As String, ByVal ShipKey As Integer) As CoreResponse

    ''' <summary>
    ''' Takes only the cart, with no ShipKey, so the call covers every shipment the cart is assigned
    ''' to.
    ''' </summary>
    <OperationContract()>
    Function RemoveCartFromShipments(ByVal AuthToken As String, ByVal CartId As String) As CoreResponse

    <OperationContract()>
    Function LookupItemByUPC(ByVal AuthToken As String, ByVal ItemUPC As String) As ItemResponse

    <OperationContract()>
    Function CheckAvailableIMSQty(ByVal AuthToken As String, ByVal GSI As GalaxyShipmentItem) As IMSQtyResponse


    ''' <summary>
    ''' Same parameters and response type as LookupItemByUPC above; the two differ only in name.
    ''' </summary>
    <OperationContract()>
    Function LookupItemByUPC_IMS(ByVal AuthToken As String, ByVal ItemUPC As String) As ItemResponse

    ''' <summary>
    ''' The return type is written fully qualified, although the IMS Imports at the top would also
    ''' resolve SlotLocationResponse; both name the same type.
    ''' </summary>
    <OperationContract()>
    Function LookupBINLocationBySlotID(ByVal AuthToken As String, ByVal SlotID As String) As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.SlotLocationResponse

    <OperationContract()>
    Function GetSalesOrdersToPack(ByVal AuthToken As String) As SalesOrderListResponse


    ''' <summary>
    ''' Packing opens an order by ShipKey, while picking opens it by SalesOrderNo.
    ''' </summary>
    <OperationContract()>
    Function OpenSalesOrderForPacking(ByVal AuthToken As String, ByVal ShipKey As Integer) As GalaxyOrderResponse


    <OperationContract()>
    Function UpdatePackOrder(ByVal AuthToken As String, Order As GalaxyOrder) As CoreResponse

    ''' <summary>
    ''' QtyToAdd is a count of units for the given shipment item; the user is identified by UserID
    ''' in addition to the token.
    ''' </summary>
    <OperationContract()>
    Function AddItemsToCart(ByVal AuthToken As String, ByVal GSI As GalaxyShipmentItem, ByVal CartID As String, ByVal UserID As String, ByVal QtyToAdd As Integer) As CoreResponse

    <OperationContract()>
    Function CancelPackOrder(ByVal AuthToken As String, PackOrder As GalaxyOrder) As CoreResponse


    <OperationContract()>
    Function GetBillToShipToAddressesBySalesOrder(ByVal AuthToken As String, ByVal SalesOrderNo As String) As BillToShipToAddressResponse

    ''' <summary>
    ''' Hold status is looked up by the integer SOKey, whereas the address lookup above uses the
    ''' SalesOrderNo string.
    ''' </summary>
    <OperationContract()>
    Function CheckOrderHoldStatus(ByVal AuthToken As String, ByVal SOKey As Integer) As HoldStatusResponse

    ''' <summary>
    ''' Same signature as LogActivity in ICoreIMSService, so both contracts can record a
    ''' UserActivity.
    ''' </summary>
    <OperationContract()>
    Function LogActivity(ByVal AuthToken As String, ByVal Act As UserActivity) As CoreResponse

End Interface
