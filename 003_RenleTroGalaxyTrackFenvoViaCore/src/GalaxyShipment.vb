Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Public Class GalaxyShipment
    ''' <summary>
    ''' Write shipment Key to pass to stored procedures
    ''' </summary>
    <DataMember>
    Public ShipKey As Integer
    ''' <summary>
    ''' Write sales order Key to pass to stored procedures
    ''' </summary>
    <DataMember>
    Public SOKey As Integer
    ''' <summary>
    ''' Write Date that this shipment was created with exception action.
    ''' </summary>
    <DataMember>
    Public CreateDate As Date
    ''' <summary>
    ''' Write Status of this Shipment. Set initially to "None" on creation..
    ''' </summary>
    <DataMember>
    Public Status As ShipmentStatus
    ''' <summary>
    ''' Write Shipment Closed flag, default false. Once shipment is marked closed any further updates will create a new shipment.
    ''' </summary>
    <DataMember>
    Public Closed As Boolean
    ''' <summary>
    ''' Write Date the shipment was closed. It is possible that another person may have be working on this shipment at the time it was closed. Indicator for this would be final shipment status set when shipment was closed.
    ''' </summary>
    <DataMember>
    Public ClosedDate As Date

    <DataMember>
    Public Items As List(Of GalaxyShipmentItem)

    ''' <summary>
    ''' ClosedDate at Date.MinValue stands for "not closed yet". CreateDate is the construction time
    ''' unless a caller overwrites it.
    ''' </summary>
    Public Sub New()
        Items = New List(Of GalaxyShipmentItem)
        CreateDate = Date.Now
        Status = ShipmentStatus.None
        Closed = False
        ClosedDate = Date.MinValue
    End Sub

    Public Sub New(DBGS As DBGalaxyShipment)
        ' The default constructor must run first so that Items exists before database items are
        ' added. CreateDate is then replaced by the stored value.
        Me.New()
        ShipKey = DBGS.ShipKey
        SOKey = DBGS.SOKey
        CreateDate = DBGS.CreateDate
        Status = DBGS.Status
        Closed = DBGS.Closed
        ClosedDate = DBGS.ClosedDate
        For Each item In DBGS.Items
            Items.Add(New GalaxyShipmentItem(item))
        Next
    End Sub

    Public Sub New(SOKey As Integer, Status As ShipmentStatus)
        Me.New()
        ' Me is required because the parameters shadow the fields of the same name.
        Me.SOKey = SOKey
        Me.Status = Status
    End Sub

    Public Function ContainsLineItemKey(Key As Integer) As Boolean

        If Items Is Nothing Then Return False

        For Each _GSIT In Items

            If _GSIT.LineItemKey = Key Then Return True

        Next

        Return False

    End Function

    Public Function GetItem(Key As Integer) As GalaxyShipmentItem

        If Items Is Nothing Then Return Nothing

        For Each _GSi In Items

            If _GSi.LineItemKey = Key Then Return _GSi

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Matches the accounting line by SOLineDistKey against LineItemKey. Returns False and changes
    ''' nothing when no item matches. On duplicate keys, only the first item is updated.
    ''' </summary>
    Public Function SetSageItem(si As SageItem) As Boolean

        If Items Is Nothing Then Return False

        If Not ContainsLineItemKey(si.SOLineDistKey) Then Return False

        GetItem(si.SOLineDistKey).SetSageItem(si)

        Return True

    End Function

    ''' <summary>
    ''' Replaces the LineItem of the first item with the same key. Returns False when there is no
    ''' such item.
    ''' </summary>
    Public Function SetLineItem(gli As GalaxyItem) As Boolean

        If Items Is Nothing Then Return False

        If Not ContainsLineItemKey(gli.LineItemKey) Then Return False

        GetItem(gli.LineItemKey).LineItem = gli

        Return True

    End Function

    ''' <summary>
    ''' Independent of shipment type: the order counts as complete only when every item's backorder
    ''' quantity is exactly zero. Negative quantities also count as incomplete. A Nothing or empty
    ''' list counts as complete.
    ''' </summary>
    Public Function IsOrderComplete() As Boolean

        If Items Is Nothing Then Return True

        For Each item In Items

            If item.TotalQtyBackOrder() <> 0 Then Return False

        Next

        Return True

    End Function

    ''' <summary>
    ''' A Nothing or empty item list counts as complete.
    ''' </summary>
    Public Function IsComplete(ShipType As ShipmentType) As Boolean

        If Items Is Nothing Then Return True

        For Each item In Items

            If Not item.IsComplete(ShipType) Then Return False

        Next

        Return True

    End Function

    Public Function HasChanged(ShipType As ShipmentType) As Boolean
        '' Check if any items in this Shipment changed after user pulled the pack slip

        If Items Is Nothing Then Return False

        ' Stops at the first changed item.
        For Each oItem As GalaxyShipmentItem In Items

            If oItem.HasChanged(ShipType) Then Return True

        Next

        Return False

    End Function

    Public Overrides Function ToString() As String
        ' Unlike the other members, this one throws when Items is Nothing. The item count goes on
        ' its own line.
        Return String.Join(vbTab, ShipKey, SOKey, CreateDate, Status, Closed, ClosedDate, vbCrLf & Items.Count.ToString)
    End Function

End Class
