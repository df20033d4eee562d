' Defines the data exchanged with a remote inventory service: an e-mail alert record with its
' event wrapper, an inventory activity record with single and list response messages, and a WCF
' client proxy. The alert and activity types only hold data. The activity record and both
' responses are marked for data-contract and binary serialization so they can cross the service
' boundary. IMSCoreClient gets a channel from ClientBase and forwards each ICoreIMSService
' operation to it unchanged, returning the service's response object, and keeps no state beyond
' what the base class manages. Activity records go out through InsertIMSActivityRecord and come
' back wrapped in IMSActivityRecordListResponse from RetrieveIMSActivityRecord.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports System.Collections.ObjectModel
Imports System.ServiceModel
Imports RenleTro.GalaxyTrack.FenvoVia.Core.WCS
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IIS


#Region "EMAIL scenarios"

''' <summary>
''' Carries one alert from creation to processing: the constructors fill the time, type, subject and
''' body, and the processing and error fields stay at their defaults until other code assigns them.
''' </summary>
Public Class EmailAlertObservation
    Public alertKey As Integer
    Public AlertTime As DateTime
    Public AlertType As EmailAlertType
    Public EmailSubject As String
    Public EmailBody As String
    Public EmailAttachment As String
    ''' <summary>
    ''' None of the constructors set ProcessTime, ErrorCode or ErrorMsg, so they start as
    ''' DateTime.MinValue, 0 and Nothing; a zero ErrorCode therefore cannot tell an unprocessed
    ''' alert from one that succeeded.
    ''' </summary>
    Public ProcessTime As DateTime
    Public ErrorCode As Integer
    Public ErrorMsg As String

    ''' <summary>
    ''' The explicit numbers fix each member's underlying integer, so an observation built with the
    ''' parameterless constructor has AlertType PackListPrinted, the zero value.
    ''' </summary>
    Public Enum EmailAlertType
        PackListPrinted = 0
        ShipmentError = 1
        BackOrderItemReceived = 2
        BackOrderItemReadyToPick = 3
        WebServiceNotice = 4
    End Enum

    ''' <summary>
    ''' AlertTime takes the local clock when the object is built, not when it is sent; both other
    ''' constructors chain here, so every instance gets a timestamp.
    ''' </summary>
    Public Sub New()
        AlertTime = DateTime.Now
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so AlertTime is set before the type is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal AlertType As EmailAlertType)
        Me.New()

        Me.AlertType = AlertType
    End Sub

    ''' <summary>
    ''' Chains through the type constructor, so one call sets time, type, subject and body;
    ''' EmailAttachment is left Nothing.
    ''' </summary>
    Public Sub New(ByVal AlertType As EmailAlertType, ByVal Subject As String, ByVal Body As String)
        Me.New(AlertType)

        EmailSubject = Subject
        EmailBody = Body
    End Sub

    ''' <summary>
    ''' The format string has only two placeholders, so String.Format uses AlertTime and AlertType
    ''' and does not reference subject, body or attachment; the result is the time text, " - " and
    ''' an enum name such as ShipmentError.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0} - {1}", AlertTime, AlertType, EmailSubject, EmailBody, EmailAttachment)
    End Function
End Class

''' <summary>
''' Wraps an observation for an event handler; it holds the same object reference, so a handler that
''' changes its fields changes them for the raiser too.
''' </summary>
Public Class EmailAlertEventArgs
    Inherits EventArgs

    Property EmailAlertObs As EmailAlertObservation

    Public Sub New(ByVal alertObservation As EmailAlertObservation)
        EmailAlertObs = alertObservation
    End Sub
End Class


#End Region

#Region "IMS ACTIVITY MANAGER( Collection). And Authentification to Work With the lock processing, For production and  delivery "

Namespace IMS

    ''' <summary>
    ''' Serializable lets binary serialization copy the private backing fields, DataContract with
    ''' DataMember on each property lets WCF use the property names, and DebuggerDisplay shows the
    ''' ToString text without quotes.
    ''' </summary>
    <Serializable()>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class IMSActivityRecord
        Private _RecordId As Long
        ''' <summary>
        ''' Each property below only reads and writes its backing field, with no validation, so any
        ''' value, including Nothing strings and negative quantities, is accepted.
        ''' </summary>
        <DataMember()>
        Public Property RecordId As Long
            Get
                Return _RecordId
            End Get
            Set(value As Long)
                _RecordId = value
            End Set
        End Property

        Private _Timestamp As Date
        <DataMember()>
        Public Property Timestamp As Date
            Get
                Return _Timestamp
            End Get
            Set(value As Date)
                _Timestamp = value
            End Set
        End Property

        Private _TransactionType As String
        <DataMember()>
        Public Property TransactionType As String
            Get
                Return _TransactionType
            End Get
            Set(value As String)
                _TransactionType = value
            End Set
        End Property

        Private _Activity As String
        <DataMember()>
        Public Property Activity As String
            Get
                Return _Activity
            End Get
            Set(value As String)
                _Activity = value
            End Set
        End Property

        Private _BINLocation As String
        <DataMember()>
        Public Property BINLocation As String
            Get
                Return _BINLocation
            End Get
            Set(value As String)
                _BINLocation = value
            End Set
        End Property

        Private _PalletID As String
        <DataMember()>
        Public Property PalletID As String
            Get
                Return _PalletID
            End Get
            Set(value As String)
                _PalletID = value
            End Set
        End Property

        Private _ItemID As String
        <DataMember()>
        Public Property ItemID As String
            Get
                Return _ItemID
            End Get
            Set(value As String)
                _ItemID = value
            End Set
        End Property

        ''' <summary>
        ''' Quantity is a plain Integer with no range check, so zero or negative values pass through
        ''' to the service as given.
        ''' </summary>
        Private _Quantity As Integer
        <DataMember()>
        Public Property Quantity As Integer
            Get
                Return _Quantity
            End Get
            Set(value As Integer)
                _Quantity = value
            End Set
        End Property

        Private _Comment As String
        <DataMember()>
        Public Property Comment As String
            Get
                Return _Comment
            End Get
            Set(value As String)
                _Comment = value
            End Set
        End Property


        Private _User As String
        <DataMember()>
        Public Property User As String
            Get
                Return _User
            End Get
            Set(value As String)
                _User = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves every string Nothing, RecordId and Quantity at 0 and Timestamp at Date.MinValue;
        ''' callers fill the properties afterwards.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are positional and eight of them are strings, so swapping two string arguments
        ''' such as PalletID and ItemID compiles but stores them in the wrong fields.
        ''' </summary>
        Public Sub New(ByVal RecordId As Long, ByVal Timestamp As Date, ByVal TransactionType As String, ByVal Activity As String, ByVal BINLocation As String, ByVal PalletID As String, ByVal ItemID As String, ByVal Quantity As Integer, ByVal Comment As String, ByVal User As String)
            Me.RecordId = RecordId
            Me.Timestamp = Timestamp
            Me.TransactionType = TransactionType
            Me.Activity = Activity
            Me.BINLocation = BINLocation
            Me.PalletID = PalletID
            Me.ItemID = ItemID
            Me.Quantity = Quantity
            Me.Comment = Comment
            Me.User = User
        End Sub

        ''' <summary>
        ''' Joins all ten fields with "*" in declaration order. The timestamp uses hh, a 12-hour
        ''' hour with no AM/PM, and no seconds, so 02:30 and 14:30 on the same day both print
        ''' "02:30", and a Nothing string contributes an empty segment.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Join("*", RecordId.ToString, Timestamp.ToString("MM/dd/yyyy hh:mm"), TransactionType, Activity, _
                BINLocation, PalletID, ItemID, Quantity.ToString, Comment, User)
        End Function

        ''' <summary>
        ''' Field-by-field equality. And evaluates all ten comparisons rather than stopping early.
        ''' Under VB string comparison, Nothing equals an empty string, so records differing only by
        ''' Nothing versus "" in Comment count as equal, while Timestamp must match exactly,
        ''' including seconds that ToString does not show.
        ''' </summary>
        Public Overloads Shared Function Compare(ByVal Product1 As IMSActivityRecord, ByVal Product2 As IMSActivityRecord) As Boolean
            Compare = ((Product1.RecordId = Product2.RecordId) And
                 (Product1.Timestamp = Product2.Timestamp) And
                 (Product1.TransactionType = Product2.TransactionType) And
                 (Product1.Activity = Product2.Activity) And
                 (Product1.BINLocation = Product2.BINLocation) And
                 (Product1.PalletID = Product2.PalletID) And
                 (Product1.ItemID = Product2.ItemID) And
                 (Product1.Quantity = Product2.Quantity) And
                 (Product1.Comment = Product2.Comment) And
                 (Product1.User = Product2.User))
        End Function
        ''' <summary>
        ''' Returns True when the two records are equal, not an ordering; it passes Me as the first
        ''' operand to Compare.
        ''' </summary>
        Public Overloads Function CompareTo(ByVal Product1 As IMSActivityRecord) As Boolean
            CompareTo = IMSActivityRecord.Compare(Me, Product1)
        End Function
        ''' <summary>
        ''' VB requires = and &lt;&gt; to be declared as a pair; both route through CompareTo, so
        ''' the left operand's instance method runs, and &lt;&gt; is simply its negation.
        ''' </summary>
        Public Shared Operator =(ByVal Product1 As IMSActivityRecord, ByVal Product2 As IMSActivityRecord) As Boolean
            Return Product1.CompareTo(Product2)
        End Operator
        Public Shared Operator <>(ByVal Product1 As IMSActivityRecord, ByVal Product2 As IMSActivityRecord) As Boolean
            Return Not Product1.CompareTo(Product2)
        End Operator
    End Class

    ''' <summary>
    ''' Single-record reply: CoreMessage supplies the error information and ActivityItem carries the
    ''' record, which stays Nothing when the error constructor is used.
    ''' </summary>
    <Serializable()>
    <DebuggerDisplay("{ToString(),nq}")>
    <DataContract()>
    Public Class IMSActivityRecordResponse
        Inherits CoreMessage

        <DataMember()>
        Public ActivityItem As IMSActivityRecord

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Used for failures; ActivityItem is not set, so callers should read the error fields
        ''' before touching it.
        ''' </summary>
        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' No base call is written, so VB implicitly runs CoreMessage's parameterless constructor
        ''' before storing the reference.
        ''' </summary>
        Public Sub New(value As IMSActivityRecord)
            Me.ActivityItem = value
        End Sub
    End Class

    <Serializable()>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class IMSActivityRecordListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' The initializer means a response built by either base-calling constructor starts with an
        ''' empty list rather than Nothing, so callers can enumerate it without a null check.
        ''' </summary>
        <DataMember()>
        Public ActivityList As List(Of IMSActivityRecord) = New List(Of IMSActivityRecord)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Replaces the initializer's list with a fresh one and copies the caller's items, so later
        ''' adds or removes on the caller's list do not affect the response, though the record
        ''' objects themselves are shared; a Nothing argument leaves the list empty.
        ''' </summary>
        Public Sub New(value As List(Of IMSActivityRecord))
            ActivityList = New List(Of IMSActivityRecord)
            If (value IsNot Nothing) Then
                ActivityList.AddRange(value)
            End If
        End Sub
    End Class

    '*************CLient***************
    Public Class IMSCoreClient
        Inherits ClientBase(Of ICoreIMSService)
        Implements ICoreIMSService

        ''' <summary>
        ''' Each constructor passes its arguments straight to ClientBase, which builds the channel
        ''' from the named endpoint configuration, an address or an explicit binding; the
        ''' parameterless form relies on the application configuration supplying the endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub


        ''' <summary>
        ''' The only operation with no return value, so a success or failure reply cannot be checked
        ''' here; a communication failure still surfaces as an exception from the channel.
        ''' </summary>
        Public Sub StationLogOff(ByVal AuthToken As String) Implements ICoreIMSService.StationLogOff
            Me.Channel.StationLogOff(AuthToken)
        End Sub

        'Mod1********************************************************************
        Public Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse Implements ICoreIMSService.SetStationStatus
            ' Most operations return CoreResponse or a typed response from the service unchanged;
            ' this class adds no checking, retrying or translation of errors.
            Return Me.Channel.SetStationStatus(AuthToken, Status)
        End Function


        ''' <summary>
        ''' GetVersion, AuthenticateStation and GetUserList are the operations that take no
        ''' AuthToken argument.
        ''' </summary>
        Public Function GetVersion() As String Implements ICoreIMSService.GetVersion
            Return Me.Channel.GetVersion
        End Function

        ''' <summary>
        ''' UsrRecord is ByRef, so the service call can replace the caller's UserRecord variable as
        ''' well as returning the CoreAuthResponse.
        ''' </summary>
        Public Function AuthenticateStation(ByVal ActivationKey As String, ByRef UsrRecord As UserRecord) As CoreAuthResponse Implements ICoreIMSService.AuthenticateStation
            Return Me.Channel.AuthenticateStation(ActivationKey, UsrRecord)
        End Function

        Public Function GetUserList() As UserListResponse Implements ICoreIMSService.GetUserList
            Return Me.Channel.GetUserList
        End Function

        Public Function RetrieveLocData(ByVal AuthToken As String, ByVal sentSlotID As String, ByVal RetrieveGoal As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.LocationListResponse Implements ICoreIMSService.RetrieveLocData
            ' sentSlotID and RetrieveGoal pass through untouched; how the goal string selects the
            ' query is decided by the service, not here.
            Return Me.Channel.RetrieveLocData(AuthToken, sentSlotID, RetrieveGoal)
        End Function

        Public Function RetrieveItemData(ByVal AuthToken As String, ByVal SentItemID As String, ByVal RetrieveGoal As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.ProductItemListResponse Implements ICoreIMSService.RetrieveItemData
            Return Me.Channel.RetrieveItemData(AuthToken, SentItemID, RetrieveGoal)
        End Function

        Public Function RetrieveReceiptData(ByVal AuthToken As String, ByVal SentPalletID As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.PalletReceiptListResponse Implements ICoreIMSService.RetrieveReceiptData
            Return Me.Channel.RetrieveReceiptData(AuthToken, SentPalletID)
        End Function

        Public Function RetrievePalletLocData(ByVal AuthToken As String, ByVal SentID As String, ByVal SearchCriteria As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.PalletLocationListResponse Implements ICoreIMSService.RetrievePalletLocData
            ' SearchCriteria is sent as given; this method does no parsing or validation of it.
            Return Me.Channel.RetrievePalletLocData(AuthToken, SentID, SearchCriteria)
        End Function

        Public Function RetrievePalletLocHistData(ByVal AuthToken As String) As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.PalletLocationListResponse Implements ICoreIMSService.RetrievePalletLocHistData
            Return Me.Channel.RetrievePalletLocHistData(AuthToken)
        End Function


        '****************** Modified For Bach Update Galaxy Track Inventory***********
        Public Function RetrieveInventoryData(ByVal AuthToken As String, ByVal SentPalletID As String, ByVal SentBINLocation As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.InventoryListResponse Implements ICoreIMSService.RetrieveInventoryData
            ' Pallet and BIN arguments go to the service as given; what happens when either is
            ' empty is decided by the service.
            Return Me.Channel.RetrieveInventoryData(AuthToken, SentPalletID, SentBINLocation)
        End Function

        '**************************************Activity Record Host Service**********
        Public Function RetrieveIMSActivityRecord(ByVal AuthToken As String, ByVal sentID As String, ByVal sentBeginDate As Date, ByVal sentEndDate As Date, ByVal RetrieveGoal As String) _
            As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.IMSActivityRecordListResponse Implements ICoreIMSService.RetrieveIMSActivityRecord

            ' The date range and goal string go to the service unchanged; the reply is an
            ' IMSActivityRecordListResponse whose list is empty rather than Nothing when built
            ' without records.
            Return Me.Channel.RetrieveIMSActivityRecord(AuthToken, sentID, sentBeginDate, sentEndDate, RetrieveGoal)
        End Function

        Public Function InsertIMSActivityRecord(ByVal AuthToken As String, ByVal ActData As IMSActivityRecord) As CoreResponse Implements ICoreIMSService.InsertIMSActivityRecord
            ' Sends the whole IMSActivityRecord, serialized through its DataMember properties, and
            ' returns the service's CoreResponse.
            Return Me.Channel.InsertIMSActivityRecord(AuthToken, ActData)
        End Function

        '******************************************************************************************

        'Modifications March 19 2010 ********************************
        Public Function RetrieveRowVerData(ByVal AuthToken As String, ByVal SentPK As String) As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.InventoryResponse Implements ICoreIMSService.RetrieveRowVerData
            Return Me.Channel.RetrieveRowVerData(AuthToken, SentPK)
        End Function

        Public Function RetrieveInventoryWithPalletLocationByItemId(ByVal AuthToken As String, ByVal ItemIDs As System.Collections.Generic.List(Of String)) As System.Collections.Generic.List(Of InventoryWithPalletLocationListResponse) Implements ICoreIMSService.RetrieveInventoryWithPalletLocationByItemId
            ' Returns a plain List of response objects rather than a single wrapper, so each
            ' element carries its own error information.
            Return Me.Channel.RetrieveInventoryWithPalletLocationByItemId(AuthToken, ItemIDs)
        End Function


        Public Function InsertSlotLocation(ByVal AuthToken As String, ByVal Slot As SlotLocation) As CoreResponse Implements ICoreIMSService.InsertSlotLocation
            Return Me.Channel.InsertSlotLocation(AuthToken, Slot)
        End Function

        ''' <summary>
        ''' The Obsolete attribute makes the compiler warn callers to use CreateItemMaster; the call
        ''' itself still reaches the service.
        ''' </summary>
        <Obsolete("Use CreateItemMaster")>
        Public Function InsertItemData(ByVal AuthToken As String, ByVal Item As ProductItem) As CoreResponse Implements ICoreIMSService.InsertItemData
            Return Me.Channel.InsertItemData(AuthToken, Item)
        End Function

        Public Function InsertPalletReceipt(ByVal AuthToken As String, ByVal Pallet As PalletReceipt) As CoreResponse Implements ICoreIMSService.InsertPalletReceipt
            Return Me.Channel.InsertPalletReceipt(AuthToken, Pallet)
        End Function

        ''' <summary>
        ''' IsHistorical is forwarded unchanged; its effect on where the location is stored is
        ''' decided by the service.
        ''' </summary>
        Public Function InsertPalletLocation(ByVal AuthToken As String, ByVal Pallet As PalletLocation, ByVal IsHistorical As Boolean) As CoreResponse Implements ICoreIMSService.InsertPalletLocation
            Return Me.Channel.InsertPalletLocation(AuthToken, Pallet, IsHistorical)
        End Function

        ''' <summary>
        ''' Declared without an access modifier, which for a class method in VB means Public, so it
        ''' is callable like its neighbours.
        ''' </summary>
        Function InsertItemUMData(ByVal AuthToken As String, ByVal Item As ProductItem) As CoreResponse Implements ICoreIMSService.InsertItemUMData
            Return Me.Channel.InsertItemUMData(AuthToken, Item)
        End Function

        Public Function InsertInventoryData(ByVal AuthToken As String, ByVal Item As Inventory) As CoreResponse Implements ICoreIMSService.InsertInventoryData
            Return Me.Channel.InsertInventoryData(AuthToken, Item)
        End Function

        '******************************************************************************************

        'Modifications Diciembre 16/2016 ********************************
        Public Function UpdateSlotLocation(ByVal AuthToken As String, ByVal Slot As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.SlotLocation) As CoreResponse Implements ICoreIMSService.UpdateSlotLocation
            Return Me.Channel.UpdateSlotLocation(AuthToken, Slot)
        End Function

        Public Function UpdateItemData(ByVal AuthToken As String, ByVal Item As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.ProductItem) As CoreResponse Implements ICoreIMSService.UpdateItemData
            Return Me.Channel.UpdateItemData(AuthToken, Item)
        End Function

        Public Function UpdatePalletReceipt(ByVal AuthToken As String, ByVal Pallet As RenleTro.GalaxyTrack.FenvoVia.Core.IMS.PalletReceipt) As CoreResponse Implements ICoreIMSService.UpdatePalletReceipt
            Return Me.Channel.UpdatePalletReceipt(AuthToken, Pallet)
        End Function

        Public Function UpdatePalletLocation(ByVal AuthToken As String, ByVal Pallet As PalletLocation, ByVal reportEdit As Boolean) As CoreResponse Implements ICoreIMSService.UpdatePalletLocation
            ' reportEdit is forwarded unchanged alongside the pallet location.
            Return Me.Channel.UpdatePalletLocation(AuthToken, Pallet, reportEdit)
        End Function

        Public Function UpdateInventoryData(ByVal AuthToken As String, ByVal Item As Inventory) As CoreResponse Implements ICoreIMSService.UpdateInventoryData
            Return Me.Channel.UpdateInventoryData(AuthToken, Item)
        End Function

        '******************************************************************************************

        'Modifications Diciembre 19/2016 ********************************
        Public Function DeleteLocData(ByVal AuthToken As String, ByVal SentLocID As String) As CoreResponse Implements ICoreIMSService.DeleteLocData
            Return Me.Channel.DeleteLocData(AuthToken, SentLocID)
        End Function

        Public Function DeleteItemData(ByVal AuthToken As String, ByVal ItemID As String) As CoreResponse Implements ICoreIMSService.DeleteItemData
            Return Me.Channel.DeleteItemData(AuthToken, ItemID)
        End Function

        Public Function DeletePalletReceipt(ByVal AuthToken As String, ByVal PalletID As String) As CoreResponse Implements ICoreIMSService.DeletePalletReceipt
            Return Me.Channel.DeletePalletReceipt(AuthToken, PalletID)
        End Function

        Public Function DeletePalletHist(ByVal AuthToken As String, ByVal Timestamp As Date) As CoreResponse Implements ICoreIMSService.DeletePalletHist
            ' Deletion is keyed by a Timestamp, so the Date passed must match what the service
            ' stores.
            Return Me.Channel.DeletePalletHist(AuthToken, Timestamp)
        End Function

        '******************************************************************************************

        'Modifications Diciembre 07/2017********************************
        Public Function TransferInventoryData(ByVal AuthToken As String, ByVal removedInvItem As Inventory, ByVal incInvItem As Inventory) As CoreResponse Implements ICoreIMSService.TransferInventoryData
            ' Sends both the removed and the incoming inventory items in one call, leaving the
            ' service to apply the two sides together.
            Return Me.Channel.TransferInventoryData(AuthToken, removedInvItem, incInvItem)
        End Function

        Public Function DeleteItemInventoryRecord(ByVal AuthToken As String, ByVal imKey As Long) As CoreResponse Implements ICoreIMSService.DeleteItemInventoryRecord
            ' imKey is a numeric key, unlike DeleteItemData, which takes the string ItemID.
            Return Me.Channel.DeleteItemInventoryRecord(AuthToken, imKey)
        End Function

        '****************************************************************************************
        'Mods 09-08-2018********************************
        Public Function CreateItemMaster(ByVal AuthToken As String, ByVal Item As ItemMaster) As CoreResponse Implements ICoreIMSService.CreateItemMaster
            ' CreateItemMaster is the replacement named by InsertItemData's Obsolete message.
            Return Me.Channel.CreateItemMaster(AuthToken, Item)
        End Function

        Public Function ReadItemMaster(ByVal AuthToken As String, ByVal ItemId As String) As ItemMasterResponse Implements ICoreIMSService.ReadItemMaster
            Return Me.Channel.ReadItemMaster(AuthToken, ItemId)
        End Function

        Public Function ReadAllItemMasters(ByVal AuthToken As String) As ItemMasterListResponse Implements ICoreIMSService.ReadAllItemMasters
            Return Me.Channel.ReadAllItemMasters(AuthToken)
        End Function

        Public Function UpdateItemMaster(ByVal AuthToken As String, ByVal Item As ItemMaster) As CoreResponse Implements ICoreIMSService.UpdateItemMaster
            Return Me.Channel.UpdateItemMaster(AuthToken, Item)
        End Function


        Public Function CreateItemUnitMeasure(ByVal AuthToken As String, ByVal ItemUM As ItemUnitMeasure) As CoreResponse Implements ICoreIMSService.CreateItemUnitMeasure
            Return Me.Channel.CreateItemUnitMeasure(AuthToken, ItemUM)
        End Function

        Public Function ReadItemUnitMeasuresByItemId(ByVal AuthToken As String, ByVal ItemId As String) As ItemUnitMeasureListResponse Implements ICoreIMSService.ReadItemUnitMeasuresByItemId
            Return Me.Channel.ReadItemUnitMeasuresByItemId(AuthToken, ItemId)
        End Function

        Public Function UpdateItemUnitMeasure(ByVal AuthToken As String, ByVal ItemUM As ItemUnitMeasure) As CoreResponse Implements ICoreIMSService.UpdateItemUnitMeasure
            Return Me.Channel.UpdateItemUnitMeasure(AuthToken, ItemUM)
        End Function

        Public Function DeleteItemUnitMeasure(ByVal AuthToken As String, ByVal umKey As Long) As CoreResponse Implements ICoreIMSService.DeleteItemUnitMeasure
            ' umKey is a numeric key for a single unit of measure, while
            ' ReadItemUnitMeasuresByItemId selects by the string item id.
            Return Me.Channel.DeleteItemUnitMeasure(AuthToken, umKey)
        End Function

        Public Function SendEmailAlert(ByVal AuthToken As String, ByVal AlertObs As EmailAlertObservation) As CoreResponse Implements ICoreIMSService.SendEmailAlert
            ' MyBase.Channel is the same ClientBase channel that other methods reach as
            ' Me.Channel; the EmailAlertObservation goes to the service through the channel.
            Return MyBase.Channel.SendEmailAlert(AuthToken, AlertObs)
        End Function

        Public Function GetBackOrdersByItemId(ByVal AuthToken As String, ByVal ItemId As String) As BackOrderItemListResponse Implements ICoreIMSService.GetBackOrdersByItemId
            Return MyBase.Channel.GetBackOrdersByItemId(AuthToken, ItemId)
        End Function

        Public Function GetCurrentBackOrderItems(ByVal AuthToken As String) As BackOrderItemListResponse Implements ICoreIMSService.GetCurrentBackOrderItems
            Return MyBase.Channel.GetCurrentBackOrderItems(AuthToken)
        End Function

        Public Function SetBackOrdertoPickState(ByVal AuthToken As String, ByVal SOKey As Integer) As CoreResponse Implements ICoreIMSService.SetBackOrdertoPickState
            ' SOKey is an Integer key forwarded unchanged to the service.
            Return MyBase.Channel.SetBackOrdertoPickState(AuthToken, SOKey)
        End Function

        Public Function LogActivity(ByVal AuthToken As String, ByVal Act As UserActivity) As CoreResponse Implements ICoreIMSService.LogActivity
            ' Like every method here, any fault raised by the channel reaches the caller as an
            ' exception, since no handling is done in this class.
            Return MyBase.Channel.LogActivity(AuthToken, Act)
        End Function

    End Class

End Namespace

#End Region
