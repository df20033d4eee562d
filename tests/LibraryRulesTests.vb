Public Class LibraryRulesTests

    Private Shared Function ShipItem(picked As Double, packed As Double, shipped As Double, available As Double) As GalaxyShipmentItem
        Dim item As New GalaxyShipmentItem(1, 10, available) With {.QtyPicked = picked, .QtyPacked = packed, .QtyShipped = shipped}
        item.LineItem = New GalaxyItem(5, 10, 6, 2)
        Return item
    End Function

    <Fact>
    Public Sub ShipmentItemQuantitiesAndTotals()
        Dim item = ShipItem(3, 2, 1, 4)
        Assert.Equal(1.0, item.QtyToPick)
        Assert.Equal(1.0, item.QtyToPack)
        Assert.Equal(1.0, item.QtyToShip)
        Assert.Equal(5, item.TotalQtyPicked())
        Assert.Equal(4, item.TotalQtyPacked())
        Assert.Equal(3, item.TotalQtyShipped())
        Assert.Equal(3, item.TotalQtyBackOrder())
        item.QtyShipped = 9
        Assert.Equal(0, item.TotalQtyBackOrder())
    End Sub

    <Fact>
    Public Sub ShipmentItemChangeAndCompletionPerShipmentType()
        Dim item = ShipItem(4, 0, 0, 4)
        Assert.True(item.HasChanged(ShipmentType.Picking))
        Assert.False(item.HasChanged(ShipmentType.Packing))
        Assert.True(item.IsComplete(ShipmentType.Picking))
        Assert.False(item.IsComplete(ShipmentType.Packing))
        Assert.True(item.IsComplete(ShipmentType.Shipping))
    End Sub

    <Fact>
    Public Sub ShipmentItemPackSlipFallbacks()
        Dim item As New GalaxyShipmentItem() With {.ItemID = "IT1", .Description = "Desk"}
        Assert.Equal("IT1", item.PackSlipItemNumber)
        Assert.Equal("Desk", item.PackSlipItemDescription)
        item.CustItemNo = "C-9"
        item.CustItemDesc = "Customer desk"
        Assert.Equal("C-9", item.PackSlipItemNumber)
        Assert.Equal("Customer desk", item.PackSlipItemDescription)
    End Sub

    <Fact>
    Public Sub ShipmentCompletesWhenNoLineIsOnBackOrderAndTakesSageItemsByLineKey()
        Dim shipment As New GalaxyShipment()
        shipment.Items.Add(ShipItem(0, 0, 4, 4))
        Assert.True(shipment.IsOrderComplete())
        shipment.Items.Add(New GalaxyShipmentItem(1, 11, 2) With {.LineItem = New GalaxyItem(5, 11, 2, 0)})
        Assert.False(shipment.IsOrderComplete())

        Assert.True(shipment.SetSageItem(New SageItem() With {.SOLineDistKey = 11, .ItemID = "IT11"}))
        Assert.Equal("IT11", shipment.GetItem(11).ItemID)
        Assert.False(shipment.SetSageItem(New SageItem() With {.SOLineDistKey = 99}))
    End Sub

    <Fact>
    Public Sub SalesOrderMergeKeepsLocalTrackingState()
        Dim order As New GalaxySalesOrder(7) With {.Status = SalesOrderStatus.Paused, .BackOrdered = True, .Locked = True}
        Dim sage As New SageSalesOrder() With {.SOKey = 99, .TranNo = "0001234", .TranCmnt = "PO-55", .CustPONo = "PO-OLD", .CustName = "Acme"}
        order.MergeSageSalesOrder(sage)
        Assert.Equal(7, order.SOKey)
        Assert.Equal(SalesOrderStatus.Paused, order.Status)
        Assert.True(order.BackOrdered)
        Assert.True(order.Locked)
        Assert.Equal("Acme", order.CustName)
        Assert.Equal("PO-55", order.CustPONo)
        Assert.Equal("1234", order.Formatted_SalesOrderNo)
        order.TranCmnt = " "
        Assert.Equal("PO-OLD", order.CustPONo)
        order.TranNo = ""
        Assert.Null(order.Formatted_SalesOrderNo)
    End Sub

    <Fact>
    Public Sub OnlyCodesFromTwentyFourAreTransactionErrors()
        Assert.False(New CoreResponse(ErrorCode.InsufficientBinQty, "").IsTxError)
        Assert.True(New CoreResponse(ErrorCode.ServerFault, "").IsTxError)
    End Sub

    <Fact>
    Public Sub UserActivityCodeRoundTripsListedKindsOnly()
        Dim act As New UserActivity(UserActivity.ActivityType.PickCompleteSO, 7, "SO1")
        Assert.Equal("PickCompleteSO", act.ActTypeAsCode)
        Dim back As New UserActivity()
        back.SetActType(act.ActTypeAsCode)
        Assert.Equal(UserActivity.ActivityType.PickCompleteSO, back.Activity)
        back.SetActType(UserActivity.ActivityTypeToCode(UserActivity.ActivityType.IMSPalletDissolved))
        Assert.Equal(UserActivity.ActivityType.Unknown, back.Activity)
    End Sub

End Class
