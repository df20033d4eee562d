' Holds one sales-order line, keyed by LineItemKey. It carries the ordered, picked, packed and
' shipped quantities and derives the back-ordered and still-pickable amounts from them. Equality,
' hashing and both operators compare LineItemKey alone, so copies with different quantities or
' SOKey are equal. The copy constructor duplicates every stored field.
Imports System.Runtime.Serialization
Imports System.ServiceModel

''' <summary>
''' Item on a GalaxyOrder (Galaxy SOLineItem)
''' </summary>
<Serializable()>
<DataContract>
Public Class GalaxyItem
    Implements IEquatable(Of GalaxyItem)

    <DataMember> Public LineItemKey As Integer

    <DataMember> Public SOKey As Integer

    <DataMember> Public Property QtyOrdered As Double

    <DataMember> Public Property QtyPicked As Double
    <DataMember> Public Property QtyPacked As Double
    <DataMember> Public Property QtyShipped As Double

    Sub New()
    End Sub

    ''' <summary>
    ''' The one shipped quantity seeds picked, packed and shipped alike, as if the line had already
    ''' passed every stage up to that amount. For example, New(5, 12, 10, 4) sets QtyPicked,
    ''' QtyPacked and QtyShipped all to 4.
    ''' </summary>
    Sub New(SOKey As Integer, LineItemKey As Integer, QtyOrd As Double, QtyShip As Double)
        Me.SOKey = SOKey
        Me.LineItemKey = LineItemKey
        Me.QtyOrdered = QtyOrd
        Me.QtyPicked = QtyShip
        Me.QtyPacked = QtyShip
        Me.QtyShipped = QtyShip
    End Sub

    Sub New(GI As GalaxyItem)
        SOKey = GI.SOKey
        LineItemKey = GI.LineItemKey
        QtyOrdered = GI.QtyOrdered
        QtyPicked = GI.QtyPicked
        QtyPacked = GI.QtyPacked
        QtyShipped = GI.QtyShipped
    End Sub

    ''' <summary>
    ''' Not clamped at zero: 10 ordered with 4 shipped gives 6, and 12 shipped gives -2.
    ''' </summary>
    ReadOnly Property QtyBackOrdered As Double
        Get
            Return QtyOrdered - QtyShipped
        End Get
    End Property


    ''' <summary>
    ''' Ordered minus picked, so 10 ordered with 7 picked leaves 3. Over-picking makes this
    ''' negative.
    ''' </summary>
    ReadOnly Property QtyAvailableToPick As Double
        Get
            Return QtyOrdered - QtyPicked
        End Get
    End Property

    Overloads Function Equals(other As GalaxyItem) As Boolean Implements IEquatable(Of GalaxyItem).Equals
        If other Is Nothing Then
            Return False
        Else
            If LineItemKey = other.LineItemKey Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        Dim castObj As GalaxyItem = TryCast(obj, GalaxyItem)

        If castObj Is Nothing Then
            Return False
        Else
            Return Equals(castObj)
        End If
    End Function

    ''' <summary>
    ''' Hashes the same key that Equals compares, which keeps hash-based collections consistent.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return LineItemKey.GetHashCode()
    End Function

    ''' <summary>
    ''' If either side is Nothing, the result is True only when both are Nothing. Otherwise the
    ''' LineItemKey comparison decides.
    ''' </summary>
    Public Shared Operator =(item1 As GalaxyItem, item2 As GalaxyItem) As Boolean
        If item1 Is Nothing OrElse item2 Is Nothing Then
            Return [Object].Equals(item1, item2)
        End If

        Return item1.Equals(item2)
    End Operator

    Public Shared Operator <>(item1 As GalaxyItem, item2 As GalaxyItem) As Boolean
        If item1 Is Nothing OrElse item2 Is Nothing Then
            Return Not [Object].Equals(item1, item2)
        End If

        Return Not item1.Equals(item2)
    End Operator

    Public Overrides Function ToString() As String
        ' The Of Double overload widens the integer keys to Double before they are joined.
        Return String.Join(Of Double)(vbTab, {LineItemKey, SOKey,
                                                    QtyOrdered, QtyPicked, QtyPacked, QtyShipped})
    End Function
End Class
