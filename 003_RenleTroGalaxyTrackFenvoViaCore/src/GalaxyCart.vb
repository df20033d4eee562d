' Describes a cart linked to a shipment and a sales order, whose identity rests only on CartId.
' Both Equals methods, GetHashCode and both operators compare only that string, so two carts with
' different ShipKey, Status or SOKey still count as equal. CartScanned has no DataMember
' attribute, so it is left out of the data contract.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Public Class GalaxyCart
    Implements IEquatable(Of GalaxyCart)

    <DataMember> Public ShipKey As Integer
    <DataMember> Public Property CartId As String
    <DataMember> Public Status As CartStatus = CartStatus.None
    <DataMember> Public CreateDate As Date
    <DataMember> Public Property SOKey As Integer
    Public Property CartScanned As Boolean


    Overloads Function Equals(Other As GalaxyCart) As Boolean Implements IEquatable(Of GalaxyCart).Equals
        If Other Is Nothing Then
            Return False
        Else
            ' Uses VB string equality, under which a Nothing CartId equals an empty one.
            If CartId = Other.CartId Then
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

        Dim castObj As GalaxyCart = TryCast(obj, GalaxyCart)

        If castObj Is Nothing Then
            Return False
        Else
            Return Equals(castObj)
        End If
    End Function

    Overrides Function GetHashCode() As Integer
        ' A Nothing CartId hashes as String.Empty, which matches the equality rule above, so carts
        ' that compare equal also hash alike.
        Return If(CartId, String.Empty).GetHashCode
    End Function

    ''' <summary>
    ''' If either side is Nothing, Object.Equals returns True only when both are Nothing. Otherwise
    ''' the CartId comparison decides.
    ''' </summary>
    Public Shared Operator =(Cart1 As GalaxyCart, Cart2 As GalaxyCart) As Boolean
        If Cart1 Is Nothing OrElse Cart2 Is Nothing Then
            Return [Object].Equals(Cart1, Cart2)
        End If

        Return Cart1.Equals(Cart2)
    End Operator

    ''' <summary>
    ''' Mirrors the equality operator, with the same handling of Nothing.
    ''' </summary>
    Public Shared Operator <>(Cart1 As GalaxyCart, Cart2 As GalaxyCart) As Boolean
        If Cart1 Is Nothing OrElse Cart2 Is Nothing Then
            Return Not [Object].Equals(Cart1, Cart2)
        End If

        Return Not Cart1.Equals(Cart2)
    End Operator

    Public Overrides Function ToString() As String
        Return String.Join(vbTab, {ShipKey, SOKey, CartId, Status, CreateDate})
    End Function
End Class
