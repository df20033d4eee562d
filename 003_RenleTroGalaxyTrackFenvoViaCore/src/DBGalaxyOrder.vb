' Holds one sales order together with its line items, and finds or removes items by LineItemKey by
' scanning the whole list on every call.
Imports System.Runtime.Serialization

Public Class DBGalaxyOrder
    'Holds all the information for a galaxy order
    <DataMember> Public SalesOrder As GalaxySalesOrder
    <DataMember> Public ItemList As List(Of GalaxyItem)

    Sub New()
        SalesOrder = New GalaxySalesOrder
        ItemList = New List(Of GalaxyItem)()
    End Sub


    ''' <summary>
    ''' Stops at the first item whose LineItemKey matches. A Nothing ItemList returns False instead
    ''' of being iterated.
    ''' </summary>
    Public Function ContainsLineItemKey(Key As Integer) As Boolean
        If ItemList Is Nothing Then Return False
        For Each gi As GalaxyItem In ItemList
            If gi.LineItemKey = Key Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns only the first match, so any later items with the same key are never reached.
    ''' Nothing means either no match or no list.
    ''' </summary>
    Public Function GetItem(Key As Integer) As GalaxyItem
        If ItemList Is Nothing Then Return Nothing
        For Each GI As GalaxyItem In ItemList
            If GI.LineItemKey = Key Then Return GI
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' RemoveAll drops every item that carries the key, not just the first one. A key with no match
    ''' leaves the list as it was.
    ''' </summary>
    Public Sub RemoveItem(Key As Integer)
        If ItemList.Exists(Function(x) x.LineItemKey = Key) Then
            ItemList.RemoveAll(Function(x) x.LineItemKey = Key)
        End If
    End Sub


End Class
