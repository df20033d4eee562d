''' <summary>
''' Galaxy Shipment
''' </summary>
Public Class DBGalaxyShipment
    Public ShipKey As Integer
    Public SOKey As Integer
    Public CreateDate As Date
    Public Status As ShipmentStatus
    Public Closed As Boolean
    Public ClosedDate As Date
    Public Items As List(Of DBGalaxyShipmentItem)

    ''' <summary>
    ''' A new shipment is stamped with the current local time and starts open, with status None and
    ''' an empty item list. ClosedDate keeps the default Date value until it is set.
    ''' </summary>
    Sub New()
        Items = New List(Of DBGalaxyShipmentItem)
        CreateDate = Date.Now
        Status = ShipmentStatus.None
        Closed = False
        ClosedDate = Nothing
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the list and timestamp exist before the
    ''' key and status are applied.
    ''' </summary>
    Sub New(SOKey As Integer, Status As ShipmentStatus)
        Me.New()
        Me.SOKey = SOKey
        Me.Status = Status
    End Sub


    ''' <summary>
    ''' Removes all items sharing the LineItemKey at once.
    ''' </summary>
    Public Sub RemoveItem(Key As Integer)
        If Items.Exists(Function(x) x.LineItemKey = Key) Then
            Items.RemoveAll(Function(x) x.LineItemKey = Key)
        End If
    End Sub

    ''' <summary>
    ''' Prints the count of Items, such as "Items: 3", not the items themselves.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(vbTab, {ShipKey, SOKey, CreateDate, Status, Closed, ClosedDate, "Items: " & Items.Count.ToString})
    End Function
End Class
