' Defines a serializable record for one back-ordered sales order line, holding customer, order,
' quantity, inventory and purchase order details, and a response message that carries a list of
' these records. Each property only reads and writes its private backing field, so a new value
' needs a field, a property, a Clone entry and a ToString entry kept in step. Clone and ToString
' visit the same 22 values in the same order. BackOrderItemListResponse starts from an empty list
' in every constructor, then either records an error through the base message or appends the
' supplied items.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract()>
Public Class BackOrderItem
#Region "Member Variables"
    ''' <summary>
    ''' Unset fields keep their type defaults: 0 for numbers, Nothing for strings and
    ''' DateTime.MinValue for dates.
    ''' </summary>
    Private _SOKey As Integer
    Private _Status As Integer
    Private _CustName As String
    Private _BackOrderedDate As DateTime
    Private _CustID As String
    Private _CustPONo As String
    Private _TranNo As String
    Private _TranDate As DateTime
    Private _ItemID As String
    Private _QtyOrdered As Double
    Private _QtyPicked As Double
    Private _QtyPacked As Double
    Private _QtyShipped As Double
    Private _QtyBO As Double
    Private _DaysOnBO As Integer
    ' 2018-09-10 - id: 580: shown on back/partial order shipment popups - custom field in SO expanded
    Private _Custom As String
    ' 2018-09-18 - id: 645: Add PONumber to partial and backorder ship screen
    Private _PONumber As String
    ''' <summary>
    ''' ETA is held as text rather than a DateTime, so it passes through without any date parsing or
    ''' validation.
    ''' </summary>
    Private _ETA As String
    ' 2018-10-10 - id: 722 - Added Vendor and Purchase Order Qty Ordered
    Private _Vendor As String
    ''' <summary>
    ''' POQtyOrd is a String, unlike the Double quantities above, so any arithmetic on it needs a
    ''' conversion first and may fail on non-numeric text.
    ''' </summary>
    Private _POQtyOrd As String
    ' 2018-12-20 - id: 199 - Use Orders by Quantity in Planner - rev 1
    Private _InventoryQtyOnHand As Double
    Private _InventoryQtyAvailable As Double
#End Region
    ''' <summary>
    ''' The DataMember attributes sit on the properties, so the data contract reads and writes
    ''' through these accessors, while the Serializable attribute separately covers the private
    ''' fields for runtime serialization.
    ''' </summary>
    <DataMember()> Public Property SOKey As Integer
        Get
            Return _SOKey
        End Get
        Set(value As Integer)
            _SOKey = value
        End Set
    End Property
    <DataMember()> Public Property Status As Integer
        Get
            Return _Status
        End Get
        Set(value As Integer)
            _Status = value
        End Set
    End Property
    <DataMember()> Public Property CustName As String
        Get
            Return _CustName
        End Get
        Set(value As String)
            _CustName = value
        End Set
    End Property
    <DataMember()> Public Property BackOrderedDate As DateTime
        Get
            Return _BackOrderedDate
        End Get
        Set(value As DateTime)
            _BackOrderedDate = value
        End Set
    End Property
    <DataMember()> Public Property CustID As String
        Get
            Return _CustID
        End Get
        Set(value As String)
            _CustID = value
        End Set
    End Property
    <DataMember()> Public Property CustPONo As String
        Get
            Return _CustPONo
        End Get
        Set(value As String)
            _CustPONo = value
        End Set
    End Property
    <DataMember()> Public Property TranNo As String
        Get
            Return _TranNo
        End Get
        Set(value As String)
            _TranNo = value
        End Set
    End Property
    <DataMember()> Public Property TranDate As DateTime
        Get
            Return _TranDate
        End Get
        Set(value As DateTime)
            _TranDate = value
        End Set
    End Property
    <DataMember()> Public Property ItemID As String
        Get
            Return _ItemID
        End Get
        Set(value As String)
            _ItemID = value
        End Set
    End Property
    <DataMember()> Public Property QtyOrdered As Double
        Get
            Return _QtyOrdered
        End Get
        Set(value As Double)
            _QtyOrdered = value
        End Set
    End Property
    <DataMember()> Public Property QtyPicked As Double
        Get
            Return _QtyPicked
        End Get
        Set(value As Double)
            _QtyPicked = value
        End Set
    End Property
    <DataMember()> Public Property QtyPacked As Double
        Get
            Return _QtyPacked
        End Get
        Set(value As Double)
            _QtyPacked = value
        End Set
    End Property
    <DataMember()> Public Property QtyShipped As Double
        Get
            Return _QtyShipped
        End Get
        Set(value As Double)
            _QtyShipped = value
        End Set
    End Property
    <DataMember()> Public Property QtyBO As Double
        Get
            Return _QtyBO
        End Get
        Set(value As Double)
            _QtyBO = value
        End Set
    End Property
    <DataMember()> Public Property DaysOnBO As Integer
        Get
            Return _DaysOnBO
        End Get
        Set(value As Integer)
            _DaysOnBO = value
        End Set
    End Property
    <DataMember()> Public Property Custom As String
        Get
            Return _Custom
        End Get
        Set(value As String)
            _Custom = value
        End Set
    End Property
    <DataMember()> Public Property PONumber As String
        Get
            Return _PONumber
        End Get
        Set(value As String)
            _PONumber = value
        End Set
    End Property

    <DataMember()> Public Property ETA As String
        Get
            Return _ETA
        End Get
        Set(value As String)
            _ETA = value
        End Set
    End Property
    <DataMember()> Public Property Vendor As String
        Get
            Return _Vendor
        End Get
        Set(value As String)
            _Vendor = value
        End Set
    End Property
    <DataMember()> Public Property POQtyOrd As String
        Get
            Return _POQtyOrd
        End Get
        Set(value As String)
            _POQtyOrd = value
        End Set
    End Property
    <DataMember()> Public Property InventoryQtyOnHand As Double
        Get
            Return _InventoryQtyOnHand
        End Get
        Set(value As Double)
            _InventoryQtyOnHand = value
        End Set
    End Property

    <DataMember()> Public Property InventoryQtyAvailable As Double
        Get
            Return _InventoryQtyAvailable
        End Get
        Set(value As Double)
            _InventoryQtyAvailable = value
        End Set
    End Property
    ''' <summary>
    ''' Clone builds its copy through this parameterless constructor and an object initializer.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Every property is an Integer, Double, DateTime or String, so this member-by-member copy
    ''' shares nothing mutable with the source; a property added later but left out here would stay
    ''' at its default in the copy.
    ''' </summary>
    Public Function Clone() As BackOrderItem
        Dim Item As New BackOrderItem With {
            .SOKey = SOKey,
            .Status = Status,
            .CustName = CustName,
            .BackOrderedDate = BackOrderedDate,
            .CustID = CustID,
            .CustPONo = CustPONo,
            .TranNo = TranNo,
            .TranDate = TranDate,
            .ItemID = ItemID,
            .QtyOrdered = QtyOrdered,
            .QtyPicked = QtyPicked,
            .QtyPacked = QtyPacked,
            .QtyShipped = QtyShipped,
            .QtyBO = QtyBO,
            .DaysOnBO = DaysOnBO,
            .Custom = Custom,
            .PONumber = PONumber,
            .ETA = ETA,
            .Vendor = Vendor,
            .POQtyOrd = POQtyOrd,
            .InventoryQtyOnHand = InventoryQtyOnHand,
            .InventoryQtyAvailable = InventoryQtyAvailable
        }
        Return Item
    End Function
    Public Overrides Function ToString() As String
        ' String.Join over these objects uses each value's default formatting, so dates and
        ' decimals follow the current culture, and a Nothing string becomes empty, e.g. a missing
        ' CustName shows as two adjacent separators.
        Return String.Join(", ", SOKey, Status, CustName, BackOrderedDate, CustID, CustPONo, TranNo, TranDate, ItemID, QtyOrdered, QtyPicked, QtyPacked, QtyShipped, QtyBO, DaysOnBO, Custom, PONumber, ETA, Vendor, POQtyOrd, InventoryQtyOnHand, InventoryQtyAvailable)

    End Function
End Class

''' <summary>
''' Message being returned with the BackOrderedItems
''' </summary>
<Serializable()>
<DataContract()>
Public Class BackOrderItemListResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Backing field for ItemList; the constructors fill it, but the public setter can still
    ''' replace it, including with Nothing.
    ''' </summary>
    Private _ItemList As List(Of BackOrderItem)

    <DataMember()> Public Property ItemList As List(Of BackOrderItem)
        Get
            Return _ItemList
        End Get
        Set(value As List(Of BackOrderItem))
            _ItemList = value
        End Set
    End Property

    ''' <summary>
    ''' Creating the list here means a response built by any constructor has a list ready to add to.
    ''' </summary>
    Public Sub New()
        ItemList = New List(Of BackOrderItem)
    End Sub

    ''' <summary>
    ''' Me.New runs first so the list exists before the error is set; the result is an empty list
    ''' carrying the error code and message.
    ''' </summary>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New()
        SetError(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Items are copied into the new list, so adding to or removing from the caller's list later
    ''' does not change this response, though the BackOrderItem objects themselves are shared; a
    ''' Nothing argument makes AddRange throw.
    ''' </summary>
    Public Sub New(value As List(Of BackOrderItem))
        Me.New()
        ItemList.AddRange(value)
    End Sub

    ''' <summary>
    ''' Defers to the base message text, so the list contents are not included.
    ''' </summary>
    Public Overrides Function toString() As String
        Return MyBase.ToString

    End Function
End Class
