' Defines the records that the inventory code exchanges through DataContract serialization: item
' master rows, item units of measure, pallet receipts, pallet moves, inventory rows and a pairing
' of inventory with a pallet move. Each record class except the pairing has a field-by-field
' Compare. That Compare backs its CompareTo and its = and <> operators. Its ToString is what the
' DebuggerDisplay attribute shows. Response classes derive from CoreMessage and are built either
' from a payload, through the base default constructor, or from an ErrorCode and message handed to
' the base constructor. Every list response constructor creates a fresh list, so a constructed
' response never carries a Nothing list.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Security
Imports System.ServiceModel
Imports RenleTro.GS1.FundamentalTypes

Namespace IMS



#Region "Item Master"

    ''' <summary>
    ''' Item master record. The = operator compares ItemID, Description and Source, but Equals and
    ''' GetHashCode keep Object's reference behavior, so List.Contains, dictionary keys and similar
    ''' library lookups still compare references, not these values.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ItemMaster
        <DataMember()> Public Property ItemID As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property Source As String

        ''' <summary>
        ''' Leaves all three properties Nothing. DataContractSerializer does not run constructors,
        ''' so deserialized instances get their values only from the payload.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ItemID As String, Description As String, Source As String)
            MyBase.New()
            Me.ItemID = ItemID
            Me.Description = Description
            Me.Source = Source
        End Sub

        ''' <summary>
        ''' Uses And, not AndAlso, so all three comparisons always run. VB string = treats Nothing
        ''' and an empty string as equal, so an ItemID of Nothing matches an ItemID of "". Both
        ''' arguments are dereferenced, so Nothing for either raises NullReferenceException.
        ''' </summary>
        Public Shared Function Compare(Item1 As ItemMaster, Item2 As ItemMaster) As Boolean
            Return (Item1.ItemID = Item2.ItemID And
                Item1.Description = Item2.Description And
                Item1.Source = Item2.Source)
        End Function
        Public Function CompareTo(Item1 As ItemMaster) As Boolean
            Return ItemMaster.Compare(Me, Item1)
        End Function

        ''' <summary>
        ''' Delegates to the left operand's CompareTo, so both sides must be non-Nothing. Test for a
        ''' missing record with Is Nothing, because x = Nothing passes Nothing into Compare, which
        ''' dereferences it.
        ''' </summary>
        Public Shared Operator =(Item1 As ItemMaster, Item2 As ItemMaster) As Boolean
            Return Item1.CompareTo(Item2)
        End Operator
        Public Shared Operator <>(Item1 As ItemMaster, Item2 As ItemMaster) As Boolean
            Return Not Item1.CompareTo(Item2)
        End Operator

        ''' <summary>
        ''' For example, it gives ItemID=A1,Description=Bolt,Source=X. A Nothing property is
        ''' formatted as empty text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("ItemID={0},Description={1},Source={2}", ItemID, Description, Source)
        End Function
    End Class
    ''' <summary>
    ''' Single-item reply. The parameterless and error constructors leave Item Nothing, so only the
    ''' value constructor guarantees a payload.
    ''' </summary>
    <Serializable()> _
    <DebuggerDisplay("{ToString(),nq}")>
    <DataContract()> _
    Public Class ItemMasterResponse
        Inherits CoreMessage

        <DataMember()> Public Item As ItemMaster

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub
        Public Sub New(value As ItemMaster)
            MyBase.New()
            Me.Item = value
        End Sub
    End Class
    <Serializable()> _
    <DebuggerDisplay("{ToString(),nq}")>
    <DataContract()> _
    Public Class ItemMasterListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Each constructor assigns a new list, so ItemList is non-Nothing after construction.
        ''' After deserialization it holds only what the payload carried, since constructors are
        ''' skipped.
        ''' </summary>
        <DataMember()> Public ItemList As List(Of ItemMaster)

        Public Sub New()
            MyBase.New()
            ItemList = New List(Of ItemMaster)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            ItemList = New List(Of ItemMaster)
        End Sub
        Public Sub New(value As List(Of ItemMaster))
            MyBase.New()
            Me.ItemList = New List(Of ItemMaster)
            ItemList = New List(Of ItemMaster)
            ' Copies the caller's elements into this response's own list. Later adds or removes on
            ' the caller's list do not show here, though the ItemMaster objects themselves are
            ' shared. Passing Nothing yields an empty list.
            If value IsNot Nothing Then ItemList.AddRange(value)
        End Sub
    End Class

#End Region
#Region "Item UoM"

    ''' <summary>
    ''' One unit-of-measure row for an item. Only a parameterless constructor exists, so callers
    ''' fill the properties directly.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ItemUnitMeasure
        <DataMember()> Public Property umKey As Long
        <DataMember()> Public Property ItemID As String
        <DataMember()> Public Property UnitOfMeasure As String
        <DataMember()> Public Property conversionFactor As Integer
        <DataMember()> Public Property Barcode As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' All five properties, umKey included, must match, and And makes every comparison run. For
        ''' example, two rows that differ only in Barcode, one Nothing and one "", still compare
        ''' equal under VB string =.
        ''' </summary>
        Public Shared Function Compare(ItemUM1 As ItemUnitMeasure, ItemUM2 As ItemUnitMeasure) As Boolean
            Return ItemUM1.umKey = ItemUM2.umKey And
                ItemUM1.ItemID = ItemUM2.ItemID And
                ItemUM1.UnitOfMeasure = ItemUM2.UnitOfMeasure And
                ItemUM1.conversionFactor = ItemUM2.conversionFactor And
                ItemUM1.Barcode = ItemUM2.Barcode
        End Function
        Public Function CompareTo(ItemUM1 As ItemUnitMeasure) As Boolean
            Return ItemUnitMeasure.Compare(Me, ItemUM1)
        End Function

        ''' <summary>
        ''' Same precondition as Compare: the left operand is dereferenced first, then the right one
        ''' inside Compare.
        ''' </summary>
        Public Shared Operator =(ItemUM1 As ItemUnitMeasure, ItemUM2 As ItemUnitMeasure) As Boolean
            Return ItemUM1.CompareTo(ItemUM2)
        End Operator
        Public Shared Operator <>(ItemUM1 As ItemUnitMeasure, ItemUM2 As ItemUnitMeasure) As Boolean
            Return Not ItemUM1.CompareTo(ItemUM2)
        End Operator

        ''' <summary>
        ''' Declared as toString, but VB names are case-insensitive, so this overrides ToString and
        ''' is what DebuggerDisplay calls.
        ''' </summary>
        Public Overrides Function toString() As String
            Return String.Format("umKey={0},ItemID={1},UnitOfMeasure={2},conversionFactor={3},Barcode={4}",
                                 umKey, ItemID, UnitOfMeasure, conversionFactor, Barcode)
        End Function
    End Class
    ''' <summary>
    ''' The error constructor leaves ItemUM Nothing. Only the value constructor sets it.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ItemUnitMeasureResponse
        Inherits CoreMessage

        <DataMember()> Public ItemUM As ItemUnitMeasure

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub
        Public Sub New(value As ItemUnitMeasure)
            MyBase.New()
            Me.ItemUM = value
        End Sub
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ItemUnitMeasureListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Never Nothing after any constructor. The error path yields an empty list, not Nothing.
        ''' </summary>
        <DataMember()> Public ItemList As List(Of ItemUnitMeasure)

        Public Sub New()
            MyBase.New()
            ItemList = New List(Of ItemUnitMeasure)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            ItemList = New List(Of ItemUnitMeasure)
        End Sub
        Public Sub New(value As List(Of ItemUnitMeasure))
            MyBase.New()
            Me.ItemList = New List(Of ItemUnitMeasure)
            ItemList = New List(Of ItemUnitMeasure)
            ' Copies the elements, so the response list is independent of the caller's list
            ' object. Nothing gives an empty list.
            If value IsNot Nothing Then ItemList.AddRange(value)
        End Sub
    End Class

#End Region
#Region "PalletLocation"

    ''' <summary>
    ''' Received-pallet record kept in public fields. DataContract serializes these the same way it
    ''' serializes properties.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class PalletReceipt
        <DataMember()> Public PalletID As String        'Pallet ID (a unique key)
        <DataMember()> Public PONumber As String
        <DataMember()> Public Vendor As String          'e.g. vendor name
        <DataMember()> Public PutAway As Integer        '0 or 1
        <DataMember()> Public User As String
        <DataMember()> Public TimeStamp As DateTime

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The first parameter is named ProductID, but its value is stored in PalletID.
        ''' </summary>
        Public Sub New(ProductID As String, PONumber As String, Vendor As String, PutAway As Integer, User As String, TimeStamp As DateTime)
            MyBase.New()
            Me.PalletID = ProductID
            Me.PONumber = PONumber
            Me.Vendor = Vendor
            Me.PutAway = PutAway
            Me.User = User
            Me.TimeStamp = TimeStamp
        End Sub

        Public Overrides Function toString() As String
            ' Joins six values with CoreDelimiter: PutAway as its decimal text and TimeStamp in
            ' CoreDTFormat. String.Join writes a Nothing field as empty text, so the field count
            ' stays six. Values are not escaped, so a value containing the delimiter changes how
            ' the joined text splits.
            Return String.Join(CoreDelimiter, PalletID, PONumber, Vendor, CStr(PutAway), User, TimeStamp.ToString(CoreDTFormat))
        End Function

        ''' <summary>
        ''' Compares all six fields. DateTime = compares ticks only, so timestamps that differ only
        ''' in Kind still match, while a one-tick difference makes the receipts unequal.
        ''' </summary>
        Public Shared Function Compare(ReceiptLog1 As PalletReceipt, ReceiptLog2 As PalletReceipt) As Boolean
            Return (ReceiptLog1.PalletID = ReceiptLog2.PalletID And
                ReceiptLog1.PONumber = ReceiptLog2.PONumber And
                ReceiptLog1.Vendor = ReceiptLog2.Vendor And
                ReceiptLog1.PutAway = ReceiptLog2.PutAway And
                ReceiptLog1.User = ReceiptLog2.User And
                ReceiptLog1.TimeStamp = ReceiptLog2.TimeStamp)
        End Function
        Public Function CompareTo(ReceiptLog1 As PalletReceipt) As Boolean
            Return PalletReceipt.Compare(Me, ReceiptLog1)
        End Function

        ''' <summary>
        ''' The left operand must be non-Nothing, because its CompareTo is called directly.
        ''' </summary>
        Public Shared Operator =(ReceiptLog1 As PalletReceipt, ReceiptLog2 As PalletReceipt) As Boolean
            Return ReceiptLog1.CompareTo(ReceiptLog2)
        End Operator
        Public Shared Operator <>(ReceiptLog1 As PalletReceipt, ReceiptLog2 As PalletReceipt) As Boolean
            Return Not ReceiptLog1.CompareTo(ReceiptLog2)
        End Operator
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class PalletReceiptListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Created empty by every constructor, so callers can add receipts without a Nothing check.
        ''' </summary>
        <DataMember()> Public PalletReceiptList As List(Of PalletReceipt)

        Public Sub New()
            MyBase.New()
            PalletReceiptList = New List(Of PalletReceipt)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            PalletReceiptList = New List(Of PalletReceipt)
        End Sub
        Public Sub New(value As List(Of PalletReceipt))
            MyBase.New()
            Me.PalletReceiptList = New List(Of PalletReceipt)
            PalletReceiptList = New List(Of PalletReceipt)
            ' Shallow copy: the list is new, but the PalletReceipt objects are shared with the
            ' caller.
            If value IsNot Nothing Then PalletReceiptList.AddRange(value)
        End Sub
    End Class
    ''' <summary>
    ''' One pallet move from FromLocation to ToLocation. RecId is its only property, and it is left
    ''' out of the parameterized constructor, ToString and Compare.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class PalletLocation

        <DataMember()> Public Property RecId As Integer
        <DataMember()> Public PalletID As String
        <DataMember()> Public FromLocation As String
        <DataMember()> Public ToLocation As String
        <DataMember()> Public State As String
        <DataMember()> Public User As String
        <DataMember()> Public TimeStamp As DateTime
        <DataMember()> Public Products As String

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(PalletID As String, FromLocation As String, ToLocation As String, State As String, User As String, TimeStamp As DateTime, Products As String)
            MyBase.New()
            Me.PalletID = PalletID
            Me.FromLocation = FromLocation
            Me.ToLocation = ToLocation
            Me.State = State
            Me.User = User
            Me.TimeStamp = TimeStamp
            Me.Products = Products
        End Sub

        Public Overrides Function toString() As String
            ' Writes seven fields in constructor order. RecId is not written, so the text cannot
            ' tell stored rows apart.
            Return String.Join(CoreDelimiter, PalletID, FromLocation, ToLocation, State, User, TimeStamp.ToString(CoreDTFormat), Products)
        End Function

        ''' <summary>
        ''' Ignores RecId. Two moves with RecId 5 and 9 but identical other fields compare equal, so
        ''' = matches move content, not stored row identity.
        ''' </summary>
        Public Shared Function Compare(PalletLoc1 As PalletLocation, PalletLoc2 As PalletLocation) As Boolean
            Return (PalletLoc1.PalletID = PalletLoc2.PalletID And
                PalletLoc1.FromLocation = PalletLoc2.FromLocation And
                PalletLoc1.ToLocation = PalletLoc2.ToLocation And
                PalletLoc1.State = PalletLoc2.State And
                PalletLoc1.User = PalletLoc2.User And
                PalletLoc1.TimeStamp = PalletLoc2.TimeStamp And
                PalletLoc1.Products = PalletLoc2.Products)
        End Function
        Public Function CompareTo(PalletLoc1 As PalletLocation) As Boolean
            Return PalletLocation.Compare(Me, PalletLoc1)
        End Function

        ''' <summary>
        ''' Both operands must be non-Nothing, because Compare reads fields from each.
        ''' </summary>
        Public Shared Operator =(PalletLoc1 As PalletLocation, PalletLoc2 As PalletLocation) As Boolean
            Return PalletLoc1.CompareTo(PalletLoc2)
        End Operator
        Public Shared Operator <>(PalletLoc1 As PalletLocation, PalletLoc2 As PalletLocation) As Boolean
            Return Not PalletLoc1.CompareTo(PalletLoc2)
        End Operator
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class PalletLocationListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Always a fresh list after construction, including on the error path.
        ''' </summary>
        <DataMember()> Public PalletLocationList As List(Of PalletLocation)

        Public Sub New()
            MyBase.New()
            PalletLocationList = New List(Of PalletLocation)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            PalletLocationList = New List(Of PalletLocation)
        End Sub
        Public Sub New(value As List(Of PalletLocation))
            MyBase.New()
            Me.PalletLocationList = New List(Of PalletLocation)
            PalletLocationList = New List(Of PalletLocation)
            ' Copies the elements. Nothing yields an empty list instead of an exception.
            If value IsNot Nothing Then PalletLocationList.AddRange(value)
        End Sub
    End Class

#End Region
#Region "Inventory"

    ''' <summary>
    ''' Stock quantity of an item at a location, bin and pallet, keyed by pk and carrying RowVer.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class Inventory
        <DataMember()> Public Property pk As Long
        <DataMember()> Public Property ItemID As String
        <DataMember()> Public Property Location As String
        <DataMember()> Public Property BINLocation As String
        <DataMember()> Public Property PalletID As String
        <DataMember()> Public Property sQty As Integer
        <DataMember()> Public Property RowVer As Rowversion

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' RowVer arrives as Integer and is converted with CType to Rowversion. Under Option Strict
        ''' this compiles only because that conversion exists for the type.
        ''' </summary>
        Public Sub New(PK As Long, ItemID As String, Location As String, BINLocation As String, PalletID As String, sQty As Integer, RowVer As Integer)
            MyBase.New()
            Me.pk = PK
            Me.ItemID = ItemID
            Me.Location = Location
            Me.BINLocation = BINLocation
            Me.PalletID = PalletID
            Me.sQty = sQty
            Me.RowVer = CType(RowVer, Rowversion)
        End Sub

        Public Overrides Function toString() As String
            ' pk, sQty and RowVer are rendered by their own ToString, and the four string fields
            ' are joined as they are. A Nothing string field becomes an empty field.
            Return String.Join(CoreDelimiter, pk.ToString, ItemID, Location, BINLocation, PalletID, sQty.ToString, RowVer.ToString)
        End Function

        ''' <summary>
        ''' Includes pk and RowVer. Suppose the same pk is read before and after an update, with
        ''' sQty 10 both times but RowVer 3 then 4. The two compare unequal, so = means the same row
        ''' at the same version, not the same stock.
        ''' </summary>
        Public Shared Function Compare(Product1 As Inventory, Product2 As Inventory) As Boolean
            Return (Product1.pk = Product2.pk And
                Product1.ItemID = Product2.ItemID And
                Product1.Location = Product2.Location And
                Product1.BINLocation = Product2.BINLocation And
                Product1.PalletID = Product2.PalletID And
                Product1.sQty = Product2.sQty And
                Product1.RowVer = Product2.RowVer)
        End Function
        Public Function CompareTo(Product1 As Inventory) As Boolean
            Return Inventory.Compare(Me, Product1)
        End Function

        ''' <summary>
        ''' The left operand is dereferenced, so compare against a missing record with Is Nothing.
        ''' </summary>
        Public Shared Operator =(Product1 As Inventory, Product2 As Inventory) As Boolean
            Return Product1.CompareTo(Product2)
        End Operator
        Public Shared Operator <>(Product1 As Inventory, Product2 As Inventory) As Boolean
            Return Not Product1.CompareTo(Product2)
        End Operator
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class InventoryResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Set only by the value constructor. The other two constructors leave it Nothing.
        ''' </summary>
        <DataMember()> Public InventoryItem As Inventory

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub
        Public Sub New(value As Inventory)
            MyBase.New()
            InventoryItem = value
        End Sub
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class InventoryListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Never Nothing after construction. An error response carries an empty list.
        ''' </summary>
        <DataMember()> Public InventoryList As List(Of Inventory)

        Public Sub New()
            MyBase.New()
            InventoryList = New List(Of Inventory)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            InventoryList = New List(Of Inventory)
        End Sub
        Public Sub New(value As List(Of Inventory))
            MyBase.New()
            Me.InventoryList = New List(Of Inventory)
            InventoryList = New List(Of Inventory)
            ' Copies the elements so the response does not share the caller's list object. Nothing
            ' gives an empty list.
            If value IsNot Nothing Then InventoryList.AddRange(value)
        End Sub
    End Class
    ''' <summary>
    ''' Pairs an inventory row with a pallet move. It defines no Compare, = operator or ToString, so
    ''' DebuggerDisplay shows Object.ToString, the type name.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class InventoryWithPalletLocation
        <DataMember()> Public Property InvRec As Inventory
        <DataMember()> Public Property PalletLocRec As PalletLocation

        ''' <summary>
        ''' Creates empty child records, so both properties are non-Nothing after default
        ''' construction. The other constructor stores its arguments as given, Nothing included.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.InvRec = New Inventory
            Me.PalletLocRec = New PalletLocation
        End Sub
        Public Sub New(InvRec As Inventory, PalletLocRec As PalletLocation)
            MyBase.New()
            Me.InvRec = InvRec
            Me.PalletLocRec = PalletLocRec
        End Sub
    End Class
    <Serializable()> _
    <DataContract()> _
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class InventoryWithPalletLocationListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' Every constructor assigns a new list. Deserialized instances depend on the payload
        ''' instead.
        ''' </summary>
        <DataMember()> Public ItemList As List(Of InventoryWithPalletLocation)

        Public Sub New()
            MyBase.New()
            ItemList = New List(Of InventoryWithPalletLocation)
        End Sub
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
            ItemList = New List(Of InventoryWithPalletLocation)
        End Sub
        Public Sub New(value As List(Of InventoryWithPalletLocation))
            MyBase.New()
            Me.ItemList = New List(Of InventoryWithPalletLocation)
            ItemList = New List(Of InventoryWithPalletLocation)
            ' Copies the pair objects by reference into a new list. Nothing yields an empty list.
            If value IsNot Nothing Then ItemList.AddRange(value)
        End Sub
    End Class

#End Region

End Namespace
