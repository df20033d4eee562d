Imports System.Runtime.Serialization

#Region "IMS Related Classes"
Namespace IMS
    ''' <summary>
    ''' A class used to combine the ItemMaster and ItemUnitMeasure data into one class.
    ''' 
    ''' For the most part this is not needed.The ItemUnitMeasure class stores the QtyPerBaseUOM and UOMName
    ''' variables.
    ''' 1/22/2018 - Modified to use references to ItemMaster and ItemUnitMeasure classes so those values only
    ''' need to be changed in one place
    ''' </summary>
    <Serializable>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ProductItem
        ''' <summary>
        ''' Both members are references. The two-argument constructor stores what it is given, so
        ''' edits to a shared ItemMaster or ItemUnitMeasure show in every ProductItem holding it.
        ''' </summary>
        <DataMember()> Public Property Item As ItemMaster
        <DataMember()> Public Property ItemUM As ItemUnitMeasure

        ''' <summary>
        ''' Both members start as empty objects, so a default instance never holds Nothing.
        ''' </summary>
        Public Sub New()
            Me.Item = New ItemMaster
            Me.ItemUM = New ItemUnitMeasure
        End Sub

        ''' <summary>
        ''' No check is made, so Nothing is stored as given.
        ''' </summary>
        Public Sub New(Item As ItemMaster, ItemUM As ItemUnitMeasure)
            Me.Item = Item
            Me.ItemUM = ItemUM
        End Sub

        Public Overrides Function ToString() As String
            ' Only Item is written because the format has one placeholder. ItemUM is passed but
            ' never shown.
            Return String.Format("{0}", Item, ItemUM)
        End Function

        ''' <summary>
        ''' Used to compare is two ProductList classes are identical
        ''' </summary>
        ''' <param name="Product1"></param>
        ''' <param name="Product2"></param>
        ''' <returns></returns>
        Public Shared Function Compare(Product1 As ProductItem, Product2 As ProductItem) As Boolean
            ' Relies on the = operators that ItemMaster and ItemUnitMeasure must define for this
            ' to compile. And evaluates both sides, and a Nothing argument throws
            ' NullReferenceException.
            Compare = _
                Product1.Item = Product2.Item And
                Product1.ItemUM = Product2.ItemUM
        End Function

        ''' <summary>
        ''' Used to compare is this ProductList class and another are identical
        ''' </summary>
        ''' <param name="Product1"></param>
        ''' <returns></returns>
        Public Function CompareTo(Product1 As ProductItem) As Boolean
            CompareTo = Compare(Me, Product1)
        End Function

        ''' <summary>
        ''' Overload of the equality operator
        ''' </summary>
        ''' <param name="Product1"></param>
        ''' <param name="Product2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator =(Product1 As ProductItem, Product2 As ProductItem) As Boolean
            ' The left operand is dereferenced, so testing an instance against Nothing with = or
            ' <> throws instead of returning False. Use Is Nothing for that test.
            Return Product1.CompareTo(Product2)
        End Operator

        ''' <summary>
        ''' Overload of the not equality operator
        ''' </summary>
        ''' <param name="Product1"></param>
        ''' <param name="Product2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator <>(Product1 As ProductItem, Product2 As ProductItem) As Boolean
            ' This is the exact negation of CompareTo, so = and <> never disagree.
            Return Not Product1.CompareTo(Product2)
        End Operator
    End Class

    ''' <summary>
    ''' Container class used to store Product IMS lists being returned from the IMS_GetItemsMatchingCriteria
    ''' function etc
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class ProductItemListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' List of the ProductItem Objects
        ''' </summary>
        <DataMember()> Public ProductItemList As List(Of ProductItem)

        ''' <summary>
        ''' Constructors do not run when the DataContractSerializer builds this object. A received
        ''' list is Nothing if the payload leaves it out.
        ''' </summary>
        Public Sub New()
            ProductItemList = New List(Of ProductItem)
        End Sub

        ''' <summary>
        ''' The list is still created on error, so a sender always holds an empty list rather than
        ''' Nothing.
        ''' </summary>
        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)

            ProductItemList = New List(Of ProductItem)
        End Sub

        Public Sub New(value As List(Of ProductItem))
            ProductItemList = New List(Of ProductItem)

            ProductItemList = New List(Of ProductItem)
            ' Nothing yields an empty list. Otherwise the elements are copied into a new list, so
            ' later adds or removes on the caller's list do not reach this response, though the
            ' ProductItem objects are shared.
            If value IsNot Nothing Then
                ProductItemList.AddRange(value)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A class used to store the SlotID and various other bits of location information
    ''' </summary>
    <Serializable>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class SlotLocation
        ''' <summary>
        ''' The SlotID (Section:Row:Slot:Level) that this product is to be placed in
        ''' </summary>
        <DataMember()> Public SlotID As String
        <DataMember()> Public Section As String
        <DataMember()> Public Row As String
        <DataMember()> Public Slot As String
        <DataMember()> Public Level As String
        ''' <summary>
        ''' Determines what products are allowed to be placed in this location. The values are determined by
        ''' Catalog Products, that are managed in the Reference Values section of Catalog Maintenance. If no values has been set for the SlotType, the default is "UNKNOWN"
        ''' </summary>
        <DataMember()> Public SlotType As String
        <DataMember()> Public ReservedProducts As List(Of String)

        ''' <summary>
        ''' Only the reserved list is created. The string fields stay Nothing until set.
        ''' </summary>
        Public Sub New()
            ReservedProducts = New List(Of String)
        End Sub

        ''' <summary>
        ''' Parameter order differs from field order: Section comes after SlotType. ReservedProducts
        ''' is stored as given, so it may be Nothing and is shared with the caller.
        ''' </summary>
        Public Sub New(SlotID As String, Row As String, Slot As String, Level As String, SlotType As String, Section As String, ReservedProducts As List(Of String))
            Me.SlotID = SlotID
            Me.Row = Row
            Me.Slot = Slot
            Me.Level = Level
            Me.SlotType = SlotType
            Me.Section = Section
            Me.ReservedProducts = ReservedProducts
        End Sub

        Public Overrides Function ToString() As String
            ' Nothing fields become empty segments, and ReservedProducts is left out. Example:
            ' SlotID "X", Row "1", Slot "2", Level "3", SlotType "T", Section "S" gives
            ' "X:1:2:3:T:S".
            Return String.Join(":", SlotID, Row, Slot, Level, SlotType, Section)
        End Function
        ''' <summary>
        ''' Used to compare is two SlotLocation class are identical
        ''' </summary>
        ''' <param name="Location1"></param>
        ''' <param name="Location2"></param>
        ''' <returns></returns>
        Public Shared Function Compare(Location1 As SlotLocation, Location2 As SlotLocation) As Boolean
            ' ReservedProducts is not compared, so slots that differ only in reserved products
            ' count as equal. VB string equality treats Nothing and an empty string as the same.
            Compare = _
                Location1.SlotID = Location2.SlotID And _
                Location1.Row = Location2.Row And _
                Location1.Slot = Location2.Slot And _
                Location1.Level = Location2.Level And _
                Location1.SlotType = Location2.SlotType And
                Location1.Section = Location2.Section
        End Function

        ''' <summary>
        ''' Used to compare is this SlotLocation class and another are identical
        ''' </summary>
        ''' <param name="Location1"></param>
        ''' <returns></returns>
        Public Function CompareTo(Location1 As SlotLocation) As Boolean
            CompareTo = Compare(Me, Location1)
        End Function

        ''' <summary>
        ''' Overload of the equality operator
        ''' </summary>
        ''' <param name="Location1"></param>
        ''' <param name="Location2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator =(Location1 As SlotLocation, Location2 As SlotLocation) As Boolean
            ' Throws NullReferenceException when the left operand is Nothing. Check with Is
            ' Nothing instead.
            Return Location1.CompareTo(Location2)
        End Operator

        ''' <summary>
        ''' Overload of the not equality operator
        ''' </summary>
        ''' <param name="Location1"></param>
        ''' <param name="Location2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator <>(Location1 As SlotLocation, Location2 As SlotLocation) As Boolean
            Return Not Location1.CompareTo(Location2)
        End Operator
    End Class

    ''' <summary>
    ''' Message from the server with the SlotLocation
    ''' </summary>
    <Serializable>
    <DebuggerDisplay("{ToString(),nq}")>
    <DataContract()>
    Public Class SlotLocationResponse
        Inherits CoreMessage
        <DataMember()> Public SlotLoc As SlotLocation
        ''' <summary>
        ''' SlotLoc stays Nothing here and in the error constructor. Only the value constructor sets
        ''' it.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ErrCode As ErrorCode)
            MyBase.New(ErrCode, ErrCode.ToString)
        End Sub

        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Stores the reference as given, and Nothing is accepted.
        ''' </summary>
        Public Sub New(value As SlotLocation)
            SlotLoc = value
        End Sub
    End Class

    ''' <summary>
    ''' Message from the server with a list of SlotLocations
    ''' </summary>
    <Serializable>
    <DataContract()>
    <DebuggerDisplay("{ToString(),nq}")>
    Public Class LocationListResponse
        Inherits CoreMessage

        ''' <summary>
        ''' List of the SlotLocation Objects
        ''' </summary>
        <DataMember()> Public LocationList As List(Of SlotLocation)

        Public Sub New()
            LocationList = New List(Of SlotLocation)
        End Sub

        Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)

            LocationList = New List(Of SlotLocation)
        End Sub

        Public Sub New(value As List(Of SlotLocation))
            LocationList = New List(Of SlotLocation)

            LocationList = New List(Of SlotLocation)
            ' Nothing gives an empty list. The elements are copied into a new list, but the
            ' SlotLocation objects are shared.
            If value IsNot Nothing Then
                LocationList.AddRange(value)
            End If
        End Sub
    End Class
End Namespace
#End Region
