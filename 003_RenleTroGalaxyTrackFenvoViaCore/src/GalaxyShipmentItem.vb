' Represents one item line on a shipment. It combines this shipment's picked, packed and shipped
' counts, item details copied from a SageItem, and a link to the order's GalaxyItem used for
' running totals. Quantities move from picked to packed to shipped. QtyToPick, QtyToPack and
' QtyToShip each give the gap to the stage before, and IsComplete and HasChanged judge each stage
' from those counts. The Total functions read LineItem, so it must be assigned before they are
' called. Equality and hashing use ShipItemkey alone.
Imports RenleTro.GS1
Imports System.Runtime.Serialization
Imports System.ServiceModel

''' <summary>
''' Item on a GalaxyShipment (Galaxy Shipment)
''' </summary>
<Serializable()>
<DataContract>
Public Class GalaxyShipmentItem
    Implements IEquatable(Of GalaxyShipmentItem)


    <DataMember> Public ShipItemkey As Integer
    <DataMember> Public ShipKey As Integer
    <DataMember> Public LineItemKey As Integer


    ''' <summary>
    ''' Quantity picked. 
    ''' </summary>
    <DataMember> Property QtyPicked As Double
    <DataMember> Property QtyPacked As Double
    <DataMember> Property QtyShipped As Double

    ''' <summary>
    ''' Sets the cap on picking for this shipment. It stays 0 unless it is passed to a constructor
    ''' or assigned.
    ''' </summary>
    <DataMember> Property QtyAvailableToPick As Double
    <DataMember> Property ItemID As String
    <DataMember> Property CustItemNo As String
    <DataMember> Property UnitMeasID As String
    <DataMember> Property Description As String
    <DataMember> Property CustItemDesc As String
    <DataMember> Property UPC As String
    <DataMember> Property QtyOnHand As Decimal
    <DataMember> Property QtyAvailable As Decimal
    <DataMember> Property SOLineNo As Integer
    <DataMember> Property ExtCmnt As String
    <DataMember> Property BinLocation As String
    <DataMember> Property PickedFromSlotLocation As String


    Public Function IsGTIN() As Boolean
        ' Delegates the check to GTIN.IsValidGtin on the raw UPC string.
        Return GTIN.IsValidGtin(UPC)
    End Function

    Public Function GTIN14() As GTIN
        ' Returns Nothing whenever UPC is not a valid GTIN, so callers must check the result.
        If IsGTIN() Then
            Return New GS1.GTIN(UPC)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Formatted UPC
    ''' </summary>
    ReadOnly Property FormattedUPC As String
        Get
            ' A valid code is returned in GTIN's Data form, parsed again on each read. Anything
            ' else is returned unchanged, including Nothing.
            If IsGTIN() Then
                Return GTIN14.Data
            Else
                Return UPC
            End If
        End Get
    End Property

    ReadOnly Property PackSlipItemNumber As String
        Get
            ' Prefers the customer's item number. A blank or whitespace CustItemNo, such as " ",
            ' falls back to ItemID.
            If String.IsNullOrWhiteSpace(CustItemNo) Then Return ItemID
            Return CustItemNo
        End Get
    End Property

    ReadOnly Property PackSlipItemDescription As String
        Get
            ' Same fallback as above, from CustItemDesc to Description.
            If String.IsNullOrWhiteSpace(CustItemDesc) Then Return Description
            Return CustItemDesc
        End Get
    End Property

    Public Function IsPickFromLocationSet() As Boolean
        Return Not String.IsNullOrWhiteSpace(PickedFromSlotLocation)
    End Function

    Private _LineItem As GalaxyItem
    ''' <summary>
    ''' Galaxy SOLineItem associated with this shipmentItem
    ''' </summary>
    <DataMember> Public Property LineItem As GalaxyItem
        Get
            Return _LineItem
        End Get
        Set(value As GalaxyItem)
            _LineItem = value
        End Set
    End Property


    ''' <summary>
    ''' New Sub()
    ''' </summary>
    Sub New()
        QtyPicked = 0
        QtyPacked = 0
        QtyShipped = 0
    End Sub


    'Used to convert DBGalaxyShipmentItem to GalaxyShipmentItem
    Sub New(DBGSI As DBGalaxyShipmentItem)
        ' Copies only the keys, the three counts and the slot location. Item details,
        ' QtyAvailableToPick and LineItem stay unset until SetSageItem or assignment.
        Me.New()
        ShipItemkey = DBGSI.ShipItemkey
        ShipKey = DBGSI.ShipKey
        LineItemKey = DBGSI.LineItemKey

        QtyPicked = DBGSI.QtyPicked
        QtyPacked = DBGSI.QtyPacked
        QtyShipped = DBGSI.QtyShipped

        PickedFromSlotLocation = DBGSI.PickedFromSlotLocation
    End Sub

    ''' <summary>
    ''' New GalaxyShipmentItem
    ''' </summary>
    Sub New(ShipKey As Integer, LineItemKey As Integer)
        Me.New
        Me.ShipKey = ShipKey
        Me.LineItemKey = LineItemKey
    End Sub

    ''' <summary>
    ''' New GalaxyShipmentItem
    ''' </summary>
    Sub New(ShipKey As Integer, LineItemKey As Integer, QtyAvailableToPick As Double)
        Me.New
        Me.ShipKey = ShipKey
        Me.LineItemKey = LineItemKey
        Me.QtyAvailableToPick = QtyAvailableToPick
    End Sub

    Sub New(ShipKey As Integer, LineItemKey As Integer, QtyAvailableToPick As Double, SI As SageItem)
        ' Chains so that the keys and the pick cap are set before the item details. A Nothing
        ' SageItem leaves the details empty.
        Me.New(ShipKey, LineItemKey, QtyAvailableToPick)
        Me.SetSageItem(SI)
    End Sub


    ReadOnly Property QtyToPick As Double
        Get
            ' For example, 10 available with 6 picked leaves 4 to pick.
            Return QtyAvailableToPick - QtyPicked
        End Get
    End Property

    ReadOnly Property QtyToPack As Double
        Get
            ' For example, 6 picked with 4 packed leaves 2 to pack.
            Return QtyPicked - QtyPacked
        End Get
    End Property

    ReadOnly Property QtyToShip As Double
        Get
            ' For example, 4 packed with 1 shipped leaves 3 to ship.
            Return QtyPacked - QtyShipped
        End Get
    End Property

    Public Function TotalQtyBackOrder() As Integer
        ' Gives the back order left after this shipment, floored at zero. A line with 10 ordered
        ' and 4 shipped has 6 back-ordered; shipping 2 here gives 4, while shipping 8 would give
        ' -2 and returns 0.
        If LineItem.QtyBackOrdered - QtyShipped < 0 Then Return 0
        ' CInt rounds to even on fractional quantities, so 2.5 becomes 2.
        Return CInt(LineItem.QtyBackOrdered - QtyShipped)
    End Function

    Public Function TotalQtyPicked() As Integer
        ' Adds this shipment's picks to those already recorded on the line. For example, 3 on the
        ' line plus 2 here gives 5.
        Return CInt(LineItem.QtyPicked + QtyPicked)
    End Function

    Public Function TotalQtyPacked() As Integer
        Return CInt(LineItem.QtyPacked + QtyPacked)
    End Function

    Public Function TotalQtyShipped() As Integer
        Return CInt(LineItem.QtyShipped + QtyShipped)
    End Function

    ''' <summary>
    ''' A stage counts as changed whenever its quantity on this shipment is nonzero. Any
    ''' ShipmentType other than the three listed returns False.
    ''' </summary>
    Public Function HasChanged(ItemType As ShipmentType) As Boolean
        Select Case ItemType
            Case ShipmentType.Picking : Return Not (QtyPicked = 0)
            Case ShipmentType.Packing : Return Not (QtyPacked = 0)
            Case ShipmentType.Shipping : Return Not (QtyShipped = 0)
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Complete means exact Double equality with the count of the stage before, so 2.9999 packed
    ''' against 3 picked is not complete. With 0 available, 0 picked already counts as complete.
    ''' </summary>
    Public Function IsComplete(ItemType As ShipmentType) As Boolean
        Select Case ItemType
            Case ShipmentType.Picking : Return QtyPicked = QtyAvailableToPick
            Case ShipmentType.Packing : Return QtyPacked = QtyPicked
            Case ShipmentType.Shipping : Return QtyShipped = QtyPacked

            Case Else
                Return False
        End Select
    End Function


    'Sets the local properties to that of the sageItem
    Public Sub SetSageItem(SI As SageItem)
        ' A Nothing SageItem is ignored, so existing details stay. PickedFromSlotLocation is never
        ' taken from the SageItem.
        If SI Is Nothing Then Return
        ItemID = SI.ItemID
        CustItemNo = SI.CustItemNo
        UnitMeasID = SI.UnitMeasID
        Description = SI.Description
        CustItemDesc = SI.CustItemDesc
        UPC = SI.UPC
        QtyOnHand = SI.QtyOnHand
        QtyAvailable = SI.QtyAvailable
        SOLineNo = SI.SOLineNo
        ExtCmnt = SI.ExtCmnt
        BinLocation = SI.BinLocation
    End Sub

    'GalaxyShipmentItem specific functions
    Public Overloads Function Equals(other As GalaxyShipmentItem) As Boolean Implements IEquatable(Of GalaxyShipmentItem).Equals
        ' Equal by ShipItemkey only, so two unsaved items that both have key 0 compare equal even
        ' if their LineItemKey values differ.
        If other Is Nothing Then
            Return False
        Else
            If ShipItemkey = other.ShipItemkey Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ShipItemkey.GetHashCode()
    End Function

    ''' <summary>
    ''' If either side is Nothing, the result is True only when both are Nothing. Otherwise the
    ''' ShipItemkey comparison decides.
    ''' </summary>
    Public Shared Operator =(item1 As GalaxyShipmentItem, item2 As GalaxyShipmentItem) As Boolean
        If item1 Is Nothing OrElse item2 Is Nothing Then
            Return [Object].Equals(item1, item2)
        End If

        Return item1.Equals(item2)
    End Operator

    Public Shared Operator <>(item1 As GalaxyShipmentItem, item2 As GalaxyShipmentItem) As Boolean
        If item1 Is Nothing OrElse item2 Is Nothing Then
            Return Not [Object].Equals(item1, item2)
        End If

        Return Not item1.Equals(item2)
    End Operator

    Public Overrides Function ToString() As String
        ' Leaves out the customer item fields, the slot location and LineItem.
        Return String.Join(vbTab, {ShipItemkey, ShipKey, LineItemKey,
                                                    QtyPicked, QtyPacked, QtyShipped,
                                                    QtyAvailableToPick,
                                                    ItemID, UnitMeasID, Description,
                                                    QtyOnHand, QtyAvailable,
                                                    UPC, SOLineNo, ExtCmnt,
                                                    BinLocation})
    End Function
End Class
