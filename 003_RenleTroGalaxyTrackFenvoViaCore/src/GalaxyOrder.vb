' Bundles one sales order with its shipment and cart list into a single serializable order.
' Lookups by line item key search the shipment's items in order and stop at the first match,
' returning False or Nothing when the shipment or its item list is missing. ToString and
' GetCartString build a multi-line text summary of the three parts.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract>
Public Class GalaxyOrder
    ''' <summary>
    ''' Write Galaxy Sales Order object with source values from SQL use for display.
    ''' </summary>
    <DataMember>
    Public SalesOrder As GalaxySalesOrder
    ''' <summary>
    ''' Write GalaxyShipment - source values from SQL. Set to zero if no shipment(s) have been created yet for the sales order.
    ''' </summary>
    <DataMember>
    Public Shipment As GalaxyShipment

    <DataMember>
    Public CartList As List(Of GalaxyCart)

    ''' <summary>
    ''' All three parts start as new objects, so they are only Nothing if a caller assigns Nothing
    ''' later.
    ''' </summary>
    Public Sub New()
        SalesOrder = New GalaxySalesOrder
        CartList = New List(Of GalaxyCart)
        Shipment = New GalaxyShipment
    End Sub

    Public Function WorkInstructionsFileName() As String

        If Not SalesOrder Is Nothing Then

            ' CustPONo returns TranCmnt when that is not blank, so the file name may come from the
            ' comment instead; e.g. "Acme" and "123" give "Acme\123.csv" on Windows.
            Return IO.Path.Combine(SalesOrder.CustName, SalesOrder.CustPONo & ".csv")

        End If

        Return Nothing

    End Function

    Public Function ContainsLineItemKey(Key As Integer) As Boolean

        If Shipment Is Nothing OrElse Shipment.Items Is Nothing Then Return False

        For Each _GSIT In Shipment.Items

            If _GSIT.LineItemKey = Key Then Return True

        Next

        Return False

    End Function

    Public Function GetItem(Key As Integer) As GalaxyShipmentItem

        If Shipment Is Nothing OrElse Shipment.Items Is Nothing Then Return Nothing

        For Each _GSI In Shipment.Items

            If _GSI.LineItemKey = Key Then Return _GSI

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Shallow copy: the sales order and shipment are shared with the original, and only the cart
    ''' list is a new list.
    ''' </summary>
    Public Function Clone() As GalaxyOrder

        Dim ret As New GalaxyOrder

        ret.SalesOrder = Me.SalesOrder
        ret.Shipment = Me.Shipment

        If CartList IsNot Nothing Then
            ret.CartList.AddRange(CartList)
        End If

        Return ret

    End Function

    Public Function GetCartString() As String

        If CartList Is Nothing OrElse CartList.Count = 0 Then Return Nothing

        Dim ret As String = ""

        For Each _cart In CartList
            ret &= _cart.CartId & " / "
        Next

        ' Drops the trailing " / "; carts 5 and 7 build "5 / 7 / ", which becomes "5 / 7".
        ret = ret.Substring(0, ret.Length - 3)

        Return ret

    End Function

    Public Overrides Function ToString() As String

        Dim ret As String = Nothing
        If SalesOrder IsNot Nothing Then
            ret = vbCrLf & SalesOrder.ToString
        Else
            ret = vbCrLf & "NO SALES ORDER"
        End If

        If Shipment IsNot Nothing Then
            ret &= (vbCrLf & Shipment.ToString)
        Else
            ret &= (vbCrLf & "NO SHIPMENT")
        End If

        If CartList IsNot Nothing Then
            ' An empty list prints "Cart/s: " with nothing after it, because GetCartString returns
            ' Nothing.
            ret &= vbCrLf & "Cart/s: " & GetCartString()
        Else
            ret &= vbCrLf & "NO CART LIST"
        End If

        Return ret

    End Function


End Class
