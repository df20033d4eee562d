''' <summary>
''' Item on a Galaxy Shipment (Single Pack Slip)
''' </summary>
Public Class DBGalaxyShipmentItem
    ''' <summary>
    ''' Stored form of a shipment item. It holds no item details or LineItem link.
    ''' GalaxyShipmentItem adds those.
    ''' </summary>
    Public ShipItemkey As Integer
    Public ShipKey As Integer
    Public LineItemKey As Integer

    ''' <summary>
    ''' Quantity picked. 
    ''' </summary>
    Public QtyPicked As Double
    Public QtyPacked As Double
    Public QtyShipped As Double

    Public PickedFromSlotLocation As String

    Sub New()
        QtyPicked = 0
        QtyPacked = 0
        QtyShipped = 0
    End Sub

    ''' <summary>
    ''' New DBGalaxyShipmentItem
    ''' </summary>
    Sub New(ShipKey As Integer, LineItemKey As Integer)
        Me.New
        Me.ShipKey = ShipKey
        Me.LineItemKey = LineItemKey
    End Sub


    ''' <summary>
    ''' Tab-separated for logging. The field order matches the declarations.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(vbTab, {ShipItemkey, ShipKey, LineItemKey, QtyPicked, QtyPacked, QtyShipped, PickedFromSlotLocation})
    End Function
End Class
