' Declares the WCF contract for inventory management: slot locations, items and their units of
' measure, item masters, pallet receipts and locations, inventory records, activity records and
' back orders. ICoreIMSService inherits IAuthBase, so an endpoint built on it also exposes
' AuthenticateStation and stations sign in through the same contract. Every operation except
' AuthenticateStation, GetVersion and GetUserList takes an AuthToken. Writes return CoreResponse,
' and reads return a type-specific list or single response.
Imports System.ServiceModel

Namespace IMS

''' <summary>
''' The station sign-in of the IMS contract.
''' </summary>
<ServiceContract()>
Public Interface IAuthBase

    ''' <summary>
    ''' Same signature as ICoreService.AuthenticateStation; UsrRecord is ByRef, so the user record
    ''' comes back to the caller along with the response.
    ''' </summary>
    <OperationContract()>
    Function AuthenticateStation(ByVal ActivationKey As String, ByRef UsrRecord As UserRecord) As CoreAuthResponse

End Interface

''' <summary>
''' The sign-in members below, with AuthenticateStation of IAuthBase, repeat those of ICoreService. They
''' belong to a separate contract and are not inherited from ICoreService, so a change in one is not
''' carried to the other.
''' </summary>
<ServiceContract()>
Public Interface ICoreIMSService
    Inherits IAuthBase

#Region "ICoreService"

    <OperationContract()>
    Function GetVersion() As String

    <OperationContract()>
    Sub StationLogOff(ByVal AuthToken As String)

    <OperationContract()>
    Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse

#End Region

    ''' <summary>
    ''' RetrieveGoal is a free-form string that also appears on RetrieveItemData and
    ''' RetrieveIMSActivityRecord; this contract does not restrict its values.
    ''' </summary>
    <OperationContract()>
    Function RetrieveLocData(ByVal AuthToken As String, ByVal sentSlotID As String, ByVal RetrieveGoal As String) As LocationListResponse

    <OperationContract()>
    Function RetrieveItemData(ByVal AuthToken As String, ByVal SentItemID As String, ByVal RetrieveGoal As String) As ProductItemListResponse

    <OperationContract()>
    Function RetrieveReceiptData(ByVal AuthToken As String, ByVal SentPalletID As String) As PalletReceiptListResponse

    ''' <summary>
    ''' SearchCriteria is another free-form string; together with SentID it selects the pallet
    ''' locations.
    ''' </summary>
    <OperationContract()>
    Function RetrievePalletLocData(ByVal AuthToken As String, ByVal SentID As String, ByVal SearchCriteria As String) As PalletLocationListResponse

    ''' <summary>
    ''' Takes no filter besides the token and shares PalletLocationListResponse with
    ''' RetrievePalletLocData.
    ''' </summary>
    <OperationContract()>
    Function RetrievePalletLocHistData(ByVal AuthToken As String) As PalletLocationListResponse

    ''' <summary>
    ''' Filters inventory by pallet ID and BIN location together.
    ''' </summary>
    <OperationContract()>
    Function RetrieveInventoryData(ByVal AuthToken As String, ByVal SentPalletID As String, ByVal SentBINLocation As String) As InventoryListResponse

    ''' <summary>
    ''' Looks up one record by SentPK and returns a single InventoryResponse instead of a list.
    ''' </summary>
    <OperationContract()>
    Function RetrieveRowVerData(ByVal AuthToken As String, ByVal SentPK As String) As InventoryResponse

    ''' <summary>
    ''' Takes several item IDs at once and is the only operation here that returns a List of
    ''' responses rather than one response object.
    ''' </summary>
    <OperationContract()>
    Function RetrieveInventoryWithPalletLocationByItemId(ByVal AuthToken As String, ByVal ItemIDs As List(Of String)) As List(Of InventoryWithPalletLocationListResponse)

    ''' <summary>
    ''' Combines an ID, a begin/end date window and a RetrieveGoal string.
    ''' </summary>
    <OperationContract()>
    Function RetrieveIMSActivityRecord(ByVal AuthToken As String, ByVal sentID As String, ByVal sentBeginDate As DateTime, ByVal sentEndDate As DateTime, ByVal RetrieveGoal As String) As IMSActivityRecordListResponse

    <OperationContract()>
    Function InsertIMSActivityRecord(ByVal AuthToken As String, ByVal ActData As IMSActivityRecord) As CoreResponse

    <OperationContract()>
    Function InsertSlotLocation(ByVal AuthToken As String, ByVal Slot As SlotLocation) As CoreResponse

    <OperationContract()>
    Function InsertItemData(ByVal AuthToken As String, ByVal Item As ProductItem) As CoreResponse

    <OperationContract()>
    Function InsertPalletReceipt(ByVal AuthToken As String, ByVal Pallet As PalletReceipt) As CoreResponse

    ''' <summary>
    ''' IsHistorical tells the insert whether the pallet location is a history entry or a current
    ''' one.
    ''' </summary>
    <OperationContract()>
    Function InsertPalletLocation(ByVal AuthToken As String, ByVal Pallet As PalletLocation, ByVal IsHistorical As Boolean) As CoreResponse

    ''' <summary>
    ''' Unit-of-measure data can be written both here, from a ProductItem, and through
    ''' CreateItemUnitMeasure, from an ItemUnitMeasure.
    ''' </summary>
    <OperationContract()>
    Function InsertItemUMData(ByVal AuthToken As String, ByVal Item As ProductItem) As CoreResponse

    <OperationContract()>
    Function InsertInventoryData(ByVal AuthToken As String, ByVal Item As Inventory) As CoreResponse

    <OperationContract()>
    Function CreateItemMaster(ByVal AuthToken As String, ByVal Item As ItemMaster) As CoreResponse

    <OperationContract()>
    Function ReadItemMaster(ByVal AuthToken As String, ByVal ItemId As String) As ItemMasterResponse

    <OperationContract()>
    Function ReadAllItemMasters(ByVal AuthToken As String) As ItemMasterListResponse

    <OperationContract()>
    Function UpdateSlotLocation(ByVal AuthToken As String, ByVal Slot As SlotLocation) As CoreResponse

    <OperationContract()>
    Function UpdateItemMaster(ByVal AuthToken As String, ByVal Item As ItemMaster) As CoreResponse

    <OperationContract()>
    Function CreateItemUnitMeasure(ByVal AuthToken As String, ByVal ItemUM As ItemUnitMeasure) As CoreResponse

    <OperationContract()>
    Function ReadItemUnitMeasuresByItemId(ByVal AuthToken As String, ByVal ItemId As String) As ItemUnitMeasureListResponse

    <OperationContract()>
    Function UpdateItemUnitMeasure(ByVal AuthToken As String, ByVal ItemUM As ItemUnitMeasure) As CoreResponse

    ''' <summary>
    ''' Unit measures and inventory records are deleted by Long keys (umKey, imKey), while other
    ''' deletes take string IDs or a timestamp.
    ''' </summary>
    <OperationContract()>
    Function DeleteItemUnitMeasure(ByVal AuthToken As String, ByVal umKey As Long) As CoreResponse

    <OperationContract()>
    Function UpdateItemData(ByVal AuthToken As String, ByVal Item As ProductItem) As CoreResponse

    <OperationContract()>
    Function UpdatePalletReceipt(ByVal AuthToken As String, ByVal Pallet As PalletReceipt) As CoreResponse

    ''' <summary>
    ''' reportEdit is a flag passed along with the updated pallet location.
    ''' </summary>
    <OperationContract()>
    Function UpdatePalletLocation(ByVal AuthToken As String, ByVal Pallet As PalletLocation, ByVal reportEdit As Boolean) As CoreResponse

    <OperationContract()>
    Function UpdateInventoryData(ByVal AuthToken As String, ByVal Item As Inventory) As CoreResponse

    <OperationContract()>
    Function DeleteLocData(ByVal AuthToken As String, ByVal sentLocID As String) As CoreResponse

    <OperationContract()>
    Function DeleteItemInventoryRecord(ByVal AuthToken As String, ByVal imKey As Long) As CoreResponse

    <OperationContract()>
    Function DeleteItemData(ByVal AuthToken As String, ByVal ItemID As String) As CoreResponse

    <OperationContract()>
    Function DeletePalletReceipt(ByVal AuthToken As String, ByVal PalletID As String) As CoreResponse

    ''' <summary>
    ''' Pallet history is deleted by a Timestamp rather than an ID.
    ''' </summary>
    <OperationContract()>
    Function DeletePalletHist(ByVal AuthToken As String, ByVal Timestamp As DateTime) As CoreResponse

    ''' <summary>
    ''' Takes the removed and the incoming Inventory records together, so both sides of a transfer
    ''' travel in one request.
    ''' </summary>
    <OperationContract()>
    Function TransferInventoryData(ByVal AuthToken As String, ByVal removedInvItem As Inventory, ByVal incInvItem As Inventory) As CoreResponse

    ''' <summary>
    ''' Unlike ICoreService.GetUserList, this overload takes no AuthToken.
    ''' </summary>
    <OperationContract()>
    Function GetUserList() As UserListResponse

    <OperationContract()>
    Function SendEmailAlert(ByVal AuthToken As String, ByVal AlertObs As EmailAlertObservation) As CoreResponse


    <OperationContract()>
    Function GetBackOrdersByItemId(ByVal AuthToken As String, ByVal ItemId As String) As BackOrderItemListResponse

    <OperationContract()>
    Function GetCurrentBackOrderItems(ByVal AuthToken As String) As BackOrderItemListResponse

    ''' <summary>
    ''' Selects the order by its integer SOKey, as ICoreService.CheckOrderHoldStatus does.
    ''' </summary>
    <OperationContract()>
    Function SetBackOrdertoPickState(ByVal AuthToken As String, ByVal SOKey As Integer) As CoreResponse

    <OperationContract()>
    Function LogActivity(ByVal AuthToken As String, ByVal Act As UserActivity) As CoreResponse

End Interface

End Namespace
