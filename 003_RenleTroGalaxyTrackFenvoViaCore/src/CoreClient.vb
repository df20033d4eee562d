Imports System.ServiceModel

''' <summary>
''' WCF proxy of the station service, like CoreReportingClient: each call goes straight to the channel.
''' </summary>
Public Class CoreClient
    Inherits ClientBase(Of ICoreService)
    Implements ICoreService

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Function GetVersion() As String Implements ICoreService.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    Public Function AuthenticateStation(ByVal ActivationKey As String, ByRef UsrRecord As UserRecord) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        Return MyBase.Channel.AuthenticateStation(ActivationKey, UsrRecord)
    End Function

    Public Sub StationLogOff(ByVal AuthToken As String) Implements ICoreService.StationLogOff
        MyBase.Channel.StationLogOff(AuthToken)
    End Sub

    Public Function GetUserList(ByVal AuthToken As String) As UserListResponse Implements ICoreService.GetUserList
        Return MyBase.Channel.GetUserList(AuthToken)
    End Function

    Public Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Return MyBase.Channel.SetStationStatus(AuthToken, Status)
    End Function

    Public Function GetSalesOrdersToPick(ByVal AuthToken As String, ByVal OrderType As SageShipPriority, ByVal OrderStatus As SalesOrderStatus) As SalesOrderListResponse Implements ICoreService.GetSalesOrdersToPick
        Return MyBase.Channel.GetSalesOrdersToPick(AuthToken, OrderType, OrderStatus)
    End Function

    Public Function OpenSalesOrderForPicking(ByVal AuthToken As String, ByVal SalesOrderNo As String) As GalaxyOrderResponse Implements ICoreService.OpenSalesOrderForPicking
        Return MyBase.Channel.OpenSalesOrderForPicking(AuthToken, SalesOrderNo)
    End Function

    Public Function CancelPickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder, ByVal GSIList As List(Of GalaxyShipmentItem), ByVal userName As String) As CoreResponse Implements ICoreService.CancelPickOrder
        Return MyBase.Channel.CancelPickOrder(AuthToken, PickOrder, GSIList, userName)
    End Function

    Public Function BackorderPickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse Implements ICoreService.BackorderPickOrder
        Return MyBase.Channel.BackorderPickOrder(AuthToken, PickOrder)
    End Function

    Public Function PausePickOrder(ByVal AuthToken As String, PickOrder As GalaxyOrder) As CoreResponse Implements ICoreService.PausePickOrder
        Return MyBase.Channel.PausePickOrder(AuthToken, PickOrder)
    End Function

    Public Function UpdatePickOrder(ByVal AuthToken As String, Order As GalaxyOrder) As CoreResponse Implements ICoreService.UpdatePickOrder
        Return MyBase.Channel.UpdatePickOrder(AuthToken, Order)
    End Function

    Public Function LookupCart(ByVal AuthToken As String, ByVal CartID As String) As CartResponse Implements ICoreService.LookupCart
        Return MyBase.Channel.LookupCart(AuthToken, CartID)
    End Function

    Public Function LookupAllShipmentCarts(ByVal AuthToken As String, ByVal CartID As String) As CartListResponse Implements ICoreService.LookupAllShipmentCarts
        Return MyBase.Channel.LookupAllShipmentCarts(AuthToken, CartID)
    End Function

    Public Function AssignCartToShipment(ByVal AuthToken As String, ByVal CartId As String, ByVal ShipKey As Integer) As CoreResponse Implements ICoreService.AssignCartToShipment
        Return MyBase.Channel.AssignCartToShipment(AuthToken, CartId, ShipKey)
    End Function

    Public Function RemoveCartFromShipments(ByVal AuthToken As String, ByVal CartId As String) As CoreResponse Implements ICoreService.RemoveCartFromShipments
        Return MyBase.Channel.RemoveCartFromShipments(AuthToken, CartId)
    End Function

    Public Function LookupItemByUPC(ByVal AuthToken As String, ByVal ItemUPC As String) As ItemResponse Implements ICoreService.LookupItemByUPC
        Return MyBase.Channel.LookupItemByUPC(AuthToken, ItemUPC)
    End Function

    Public Function CheckAvailableIMSQty(ByVal AuthToken As String, ByVal GSI As GalaxyShipmentItem) As IMSQtyResponse Implements ICoreService.CheckAvailableIMSQty
        Return MyBase.Channel.CheckAvailableIMSQty(AuthToken, GSI)
    End Function

    Public Function LookupItemByUPC_IMS(ByVal AuthToken As String, ByVal ItemUPC As String) As ItemResponse Implements ICoreService.LookupItemByUPC_IMS
        Return MyBase.Channel.LookupItemByUPC_IMS(AuthToken, ItemUPC)
    End Function

    Public Function LookupBINLocationBySlotID(ByVal AuthToken As String, ByVal SlotID As String) As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.SlotLocationResponse Implements ICoreService.LookupBINLocationBySlotID
        Return MyBase.Channel.LookupBINLocationBySlotID(AuthToken, SlotID)
    End Function

    Public Function GetSalesOrdersToPack(ByVal AuthToken As String) As SalesOrderListResponse Implements ICoreService.GetSalesOrdersToPack
        Return MyBase.Channel.GetSalesOrdersToPack(AuthToken)
    End Function

    Public Function OpenSalesOrderForPacking(ByVal AuthToken As String, ByVal ShipKey As Integer) As GalaxyOrderResponse Implements ICoreService.OpenSalesOrderForPacking
        Return MyBase.Channel.OpenSalesOrderForPacking(AuthToken, ShipKey)
    End Function

    Public Function UpdatePackOrder(ByVal AuthToken As String, Order As GalaxyOrder) As CoreResponse Implements ICoreService.UpdatePackOrder
        Return MyBase.Channel.UpdatePackOrder(AuthToken, Order)
    End Function

    Public Function AddItemsToCart(ByVal AuthToken As String, ByVal GSI As GalaxyShipmentItem, ByVal CartID As String, ByVal UserID As String, ByVal QtyToAdd As Integer) As CoreResponse Implements ICoreService.AddItemsToCart
        Return MyBase.Channel.AddItemsToCart(AuthToken, GSI, CartID, UserID, QtyToAdd)
    End Function

    Public Function CancelPackOrder(ByVal AuthToken As String, PackOrder As GalaxyOrder) As CoreResponse Implements ICoreService.CancelPackOrder
        Return MyBase.Channel.CancelPackOrder(AuthToken, PackOrder)
    End Function

    Public Function GetBillToShipToAddressesBySalesOrder(ByVal AuthToken As String, ByVal SalesOrderNo As String) As BillToShipToAddressResponse Implements ICoreService.GetBillToShipToAddressesBySalesOrder
        Return MyBase.Channel.GetBillToShipToAddressesBySalesOrder(AuthToken, SalesOrderNo)
    End Function

    Public Function CheckOrderHoldStatus(ByVal AuthToken As String, ByVal SOKey As Integer) As HoldStatusResponse Implements ICoreService.CheckOrderHoldStatus
        Return MyBase.Channel.CheckOrderHoldStatus(AuthToken, SOKey)
    End Function

    Public Function LogActivity(ByVal AuthToken As String, ByVal Act As UserActivity) As CoreResponse Implements ICoreService.LogActivity
        Return MyBase.Channel.LogActivity(AuthToken, Act)
    End Function

End Class
