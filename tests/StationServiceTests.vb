Imports GalaxyTrack.FenvoVia.Core

''' <summary>
''' The pick and pack station service (ICoreService) through CoreClient, the hosted service and the
''' SQL Server stand-in, behind the licence: each test's station row already holds the auth token
''' its calls carry. Where a job rests on a hidden (StringTable) statement, the test asserts what
''' the plain code answers at that stop.
''' </summary>
<Collection("service")>
Public Class StationServiceTests

    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    ''' <summary>A signed-in station: its row holds the token that is returned.</summary>
    Private Function SignedInStation(name As String, Optional userLoggedIn As Object = Nothing) As String
        Dim token = Guid.NewGuid().ToString()
        Gt("INSERT INTO StationMaster (Name, AuthToken, AuthTimestamp, UserLoggedIn) VALUES (@name, @token, GETDATE(), @user)",
           "@name", name, "@token", token, "@user", userLoggedIn)
        Return token
    End Function

    Private Function Gt(sql As String, ParamArray nameValues() As Object) As Object
        Return Fx.Exec("GalaxyTrack", sql, nameValues)
    End Function

    Private Function Sage(sql As String, ParamArray nameValues() As Object) As Object
        Return Fx.Exec("Sage500", sql, nameValues)
    End Function

    ''' <summary>An open Sage order with one line of 5 of item ItemID (keys all soKey).</summary>
    Private Sub SageOrder(soKey As Integer, tranNo As String)
        Sage("INSERT INTO tsoSalesOrder (SOKey, TranNo, Status, UpdateCounter) VALUES (@k, @no, 1, 1)", "@k", soKey, "@no", tranNo)
        Sage("INSERT INTO timItem (ItemKey, ItemID) VALUES (@k, @id)", "@k", soKey, "@id", "IT" & soKey)
        Sage("INSERT INTO tsoSOLine (SOLineKey, SOKey, SOLineNo, ItemKey) VALUES (@k, @k, 1, @k)", "@k", soKey)
        Sage("INSERT INTO tsoSOLineDist (SOLineDistKey, SOLineKey, QtyOrd) VALUES (@k, @k, 5)", "@k", soKey)
    End Sub

    ''' <summary>A GalaxyTrack shipment of the order with one item (SerialKey = ShipKey); returns its ShipKey.</summary>
    Private Function Shipment(soKey As Integer) As Integer
        Dim shipKey = CInt(Gt("INSERT INTO OoShipment (SOKey, Status) VALUES (@k, 0); SELECT SCOPE_IDENTITY()", "@k", soKey))
        Gt("INSERT INTO OoShipmentDetail (ShipKey, SerialKey, QtyPicked) VALUES (@s, @s, 0)", "@s", shipKey)
        Return shipKey
    End Function

    Private Shared Function Order(soKey As Integer, tranNo As String, shipKey As Integer) As GalaxyOrder
        Dim o As New GalaxyOrder With {.SalesOrder = New GalaxySalesOrder(soKey) With {.TranNo = tranNo}}
        o.Shipment = New GalaxyShipment(soKey, ShipmentStatus.Open) With {.ShipKey = shipKey}
        o.Shipment.Items.Add(New GalaxyShipmentItem(shipKey, soKey, 5) With {.ItemID = "IT" & soKey, .QtyPicked = 5,
                             .LineItem = New GalaxyItem(soKey, soKey, 5, 0)})
        Return o
    End Function

    <Fact>
    Public Sub StationGetsUsersSendsStatusAndLogsOff()
        Dim token = SignedInStation("C1-STATION")
        Gt("INSERT INTO Users (UserName, UserPin) VALUES ('C1 Operator', '1234')")
        Using station As New CoreClient("netTcp_Core")
            Dim users = station.GetUserList(token)
            Assert.False(users.IsError, users.ErrMsg)
            Assert.Contains(users.UserList, Function(u) u.UserName = "C1 Operator")
            Assert.False(station.SetStationStatus(token, New StationStatus With {.IsOnLine = True}).IsError)
            station.StationLogOff(token)
            Assert.IsType(Of DBNull)(Gt("SELECT AuthToken FROM StationMaster WHERE Name = 'C1-STATION'"))
            ' The token is spent: the station is refused until it signs in again.
            Assert.Equal(ErrorCode.NotActivated, station.GetUserList(token).ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub PickingRunsToTheHiddenOrderStatements()
        Dim token = SignedInStation("C2-STATION")
        SageOrder(14201, "C2-PICK")
        Using station As New CoreClient("netTcp_Core")
            ' Orders to pick: the Sage headers load; each order's GalaxyTrack record (LoadSalesOrder) is hidden.
            Assert.Equal(ErrorCode.DatabaseError, station.GetSalesOrdersToPick(token, SageShipPriority.ALL, SalesOrderStatus.ALL).ErrCode)
            ' Open: the Sage order loads, the new GalaxyTrack order (UpdateSalesOrder) is hidden and rolled back.
            Dim opened = station.OpenSalesOrderForPicking(token, "C2-PICK")
            Assert.Equal(ErrorCode.GalaxyDBError, opened.ErrCode)
            Assert.Equal(0, CInt(Gt("SELECT COUNT(*) FROM OoShipment WHERE SOKey = 14201")))
            ' Update and pause stop at the first shipment item (UpdateShipmentItem).
            Dim shipKey = Shipment(14201)
            Assert.Equal(ErrorCode.CriticalError, station.UpdatePickOrder(token, Order(14201, "C2-PICK", shipKey)).ErrCode)
            Assert.Equal(ErrorCode.UnknownError, station.PausePickOrder(token, Order(14201, "C2-PICK", shipKey)).ErrCode)
            ' Cancel gives the shipment back, then stops at the sales order (InsertSalesOrder): all rolled back.
            Dim cancelled = station.CancelPickOrder(token, Order(14201, "C2-PICK", shipKey), New List(Of GalaxyShipmentItem), "picker")
            Assert.Equal(ErrorCode.DatabaseError, cancelled.ErrCode)
            Assert.StartsWith("There was a problem resetting the Sales order", cancelled.ErrMsg)
            Assert.Equal(1, CInt(Gt("SELECT COUNT(*) FROM OoShipment WHERE ShipKey = @s", "@s", shipKey)))
            ' Back-order deletes the shipment's items outside any transaction, then stops at InsertSalesOrder.
            Dim backOrdered = station.BackorderPickOrder(token, Order(14201, "C2-PICK", shipKey))
            Assert.Equal(ErrorCode.DatabaseError, backOrdered.ErrCode)
            Assert.Equal(0, CInt(Gt("SELECT COUNT(*) FROM OoShipmentDetail WHERE ShipKey = @s", "@s", shipKey)))
        End Using
    End Sub

    <Fact>
    Public Sub OrderLockedByAnotherStationIsNotOpenedForPicking()
        Dim token = SignedInStation("C2-LOCK-STATION")
        SageOrder(14202, "C2-LOCKED")
        Gt("INSERT INTO OoSalesOrder (SOKey, TranNo, SOUpdateCounter, Locked, LockedBy, LockedReason) VALUES (14202, 'C2-LOCKED', 1, 1, 'OTHER', @open)",
           "@open", CInt(ShipmentStatus.Open))
        Gt("INSERT INTO OoSalesOrderDetail (SOLineItemKey, SOKey, QtyOrdered) VALUES (14202, 14202, 5)")
        Using station As New CoreClient("netTcp_Core")
            Assert.Equal(ErrorCode.SalesOrderLockedError, station.OpenSalesOrderForPicking(token, "C2-LOCKED").ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub MissingCartOrderAndPackShipmentAreAnsweredWithTheirCodes()
        Dim token = SignedInStation("MISSING-STATION")
        Using station As New CoreClient("netTcp_Core")
            Assert.Equal(ErrorCode.CartNotFound, station.LookupCart(token, "NO-CART").ErrCode)
            Assert.Equal(ErrorCode.CartNotFound, station.AssignCartToShipment(token, "NO-CART", 14).ErrCode)
            Assert.Equal(ErrorCode.CartNotFound, station.RemoveCartFromShipments(token, "NO-CART").ErrCode)
            Assert.Equal(ErrorCode.SageOrderNotFound, station.OpenSalesOrderForPicking(token, "NO-ORDER").ErrCode)
            Assert.Equal(ErrorCode.NoCartsFound, station.OpenSalesOrderForPacking(token, -14).ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub CartIsLookedUpAssignedListedRemovedAndFilled()
        Dim token = SignedInStation("C3-STATION")
        Gt("INSERT INTO OoCart (CartID, Status) VALUES ('C3-A', 0)")
        Gt("INSERT INTO OoCart (CartID, ShipKey, Status) VALUES ('C3-B', 14301, 3)")
        Gt("INSERT INTO IMSInventory (ItemID, Location, BINLocation, Quantity) VALUES ('C3-ITEM', 'Reserve', 'C3-SLOT', 10)")
        Using station As New CoreClient("netTcp_Core")
            Assert.Equal("C3-A", station.LookupCart(token, "C3-A").Cart.CartId)
            Assert.False(station.AssignCartToShipment(token, "C3-A", 14301).IsError)
            Assert.Equal(CartStatus.Assigned, CType(Gt("SELECT Status FROM OoCart WHERE CartID = 'C3-A' AND ShipKey = 14301"), CartStatus))
            Dim carts = station.LookupAllShipmentCarts(token, "C3-A")
            Assert.Equal({"C3-A", "C3-B"}, carts.CartList.Select(Function(c) c.CartId).OrderBy(Function(c) c))
            Dim item As New GalaxyShipmentItem With {.ItemID = "C3-ITEM", .PickedFromSlotLocation = "C3-SLOT"}
            Dim added = station.AddItemsToCart(token, item, "C3-A", "picker", 4)
            Assert.False(added.IsError, added.ErrMsg)
            Assert.Equal(6, CInt(Gt("SELECT Quantity FROM IMSInventory WHERE ItemID = 'C3-ITEM' AND PalletID IS NULL")))
            Assert.Equal(4, CInt(Gt("SELECT Quantity FROM IMSInventory WHERE ItemID = 'C3-ITEM' AND PalletID = 'C3-A'")))
            Assert.Equal("C3-SLOT", CStr(Gt("SELECT ToLocation FROM IMSPalletLocation WHERE PalletID = 'C3-A'")))
            Assert.False(station.RemoveCartFromShipments(token, "C3-A").IsError)
            Assert.Equal(CartStatus.Dangling, CType(Gt("SELECT Status FROM OoCart WHERE CartID = 'C3-A' AND ShipKey IS NULL"), CartStatus))
        End Using
    End Sub

    <Fact>
    Public Sub CartIsNotFilledBeyondTheSlotStock()
        Dim token = SignedInStation("C3-SHORT-STATION")
        Gt("INSERT INTO OoCart (CartID, Status) VALUES ('C3-SHORT', 0)")
        Gt("INSERT INTO IMSInventory (ItemID, Location, BINLocation, Quantity) VALUES ('C3-FEW', 'Reserve', 'C3-SLOT2', 2)")
        Using station As New CoreClient("netTcp_Core")
            Dim item As New GalaxyShipmentItem With {.ItemID = "C3-FEW", .PickedFromSlotLocation = "C3-SLOT2"}
            Assert.Equal(ErrorCode.CartExhausted, station.AddItemsToCart(token, item, "C3-SHORT", "picker", 3).ErrCode)
            Assert.Equal(2, CInt(Gt("SELECT Quantity FROM IMSInventory WHERE ItemID = 'C3-FEW'")))
        End Using
    End Sub

    <Fact>
    Public Sub StockAndSlotAreReadAndItemLookupStopsAtItsHiddenQuery()
        Dim token = SignedInStation("C4-STATION")
        Gt("INSERT INTO IMSInventory (ItemID, Location, BINLocation, Quantity) VALUES ('C4-ITEM', 'Reserve', 'C4-SLOT', 7)")
        Gt("INSERT INTO SlotLocations (SlotID, [Section], [Row], [Slot], [Level], SlotType) VALUES ('C4-SLOT', 'S1', 'R2', 'T3', 'L4', 'PICK')")
        Using station As New CoreClient("netTcp_Core")
            Dim item As New GalaxyShipmentItem With {.ItemID = "C4-ITEM", .PickedFromSlotLocation = "C4-SLOT"}
            Dim qty = station.CheckAvailableIMSQty(token, item)
            Assert.False(qty.IsError, qty.ErrMsg)
            Assert.Equal(7, qty.AvailableQty)
            Dim slot = station.LookupBINLocationBySlotID(token, "C4-SLOT")
            Assert.Equal({"S1", "R2", "T3", "L4"}, {slot.SlotLoc.Section, slot.SlotLoc.Row, slot.SlotLoc.Slot, slot.SlotLoc.Level})
            ' Both UPC lookups rest on TryReadItem's hidden query.
            Assert.Equal(ErrorCode.InternalError, station.LookupItemByUPC(token, "012345678905").ErrCode)
            Assert.Equal(ErrorCode.InternalError, station.LookupItemByUPC_IMS(token, "012345678905").ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub PackingRunsToTheHiddenShipmentStatements()
        Dim token = SignedInStation("C5-STATION")
        SageOrder(14501, "C5-PACK")
        Dim shipKey = Shipment(14501)
        Gt("INSERT INTO OoCart (CartID, ShipKey, Status) VALUES ('C5-CART', @s, 3)", "@s", shipKey)
        Using station As New CoreClient("netTcp_Core")
            Assert.Equal(ErrorCode.DatabaseError, station.GetSalesOrdersToPack(token).ErrCode)
            ' The shipment's carts load; the shipment itself (LoadShipmentByKey) is hidden.
            Assert.Equal(ErrorCode.SQLError, station.OpenSalesOrderForPacking(token, shipKey).ErrCode)
            ' The pack stops at the first item (UpdateShipmentItem) and is rolled back, so Sage posting
            ' is skipped: the shipment is stamped with no Sage number (255, SO 0) and an alert is logged.
            Assert.Equal(ErrorCode.SAGE_SHIPPING_ERROR, station.UpdatePackOrder(token, Order(14501, "C5-PACK", shipKey)).ErrCode)
            Assert.Equal(255, CInt(Gt("SELECT QtyPicked FROM OoShipmentDetail WHERE ShipKey = @s AND Status = 0", "@s", shipKey)))
            Assert.Equal(1, CInt(Gt("SELECT COUNT(*) FROM EmailAlert WHERE EmailSubject = 'Insert into Sage 100 failed for Pack Order C5-PACK'")))
            ' Cancel sets the shipment back to Pack, then stops at the sales order (InsertSalesOrder).
            Assert.Equal(ErrorCode.SQL_ERROR, station.CancelPackOrder(token, Order(14501, "C5-PACK", shipKey)).ErrCode)
            Assert.Equal(0, CInt(Gt("SELECT Status FROM OoShipment WHERE ShipKey = @s", "@s", shipKey)))
        End Using
    End Sub

    <Fact>
    Public Sub AddressesComeFromSageAndHoldFromKern()
        Dim token = SignedInStation("C6-STATION")
        Sage("INSERT INTO tsoSalesOrder (SOKey, TranNo, BillToAddrKey, DfltShipToAddrKey) VALUES (14601, '0000014601', 14611, 14612)")
        Sage("INSERT INTO SageAddress (AddrKey, AddrName, City) VALUES (14611, 'Bill Co', 'Billtown')")
        Sage("INSERT INTO SageAddress (AddrKey, AddrName, City) VALUES (14612, 'Ship Co', 'Shipville')")
        Sage("INSERT INTO [Kern].dbo.AR_Customer (u_CUSTID, u_XACCT_INVOnHold) VALUES (14601, 1)")
        Using station As New CoreClient("netTcp_Core")
            Dim addresses = station.GetBillToShipToAddressesBySalesOrder(token, "14601")
            Assert.False(addresses.IsError, addresses.ErrMsg)
            Assert.Equal("Billtown", addresses.BillToAddress.City)
            Assert.Equal("Ship Co", addresses.ShipToAddress.AddrName)
            Dim hold = station.CheckOrderHoldStatus(token, 14601)
            Assert.False(hold.IsError, hold.ErrMsg)
            Assert.True(hold.OnHold)
            Assert.Equal("Ar Invoices On Hold", hold.HoldReason)
        End Using
    End Sub

    <Fact>
    Public Sub ActivityIsLoggedWithTheStationName()
        Dim token = SignedInStation("C7-STATION")
        Using station As New CoreClient("netTcp_Core")
            Dim act As New UserActivity(UserActivity.ActivityType.PickOpenSO, 71, "C7-SO", "C7-CUST")
            Assert.False(station.LogActivity(token, act).IsError)
            Assert.Equal("C7-STATION", CStr(Gt("SELECT StationName FROM UserActivity WHERE SalesOrder = 'C7-SO' AND ActType = 'PickOpenSO'")))
        End Using
    End Sub

    <Fact>
    Public Sub LoginIsRefusedOnAStationAnotherUserHolds()
        Dim token = SignedInStation("C7-HELD-STATION", 72)
        Using station As New CoreClient("netTcp_Core")
            Dim other As New UserActivity(UserActivity.ActivityType.LogIn, 73)
            Assert.Equal(ErrorCode.SystemError, station.LogActivity(token, other).ErrCode)
            Assert.Equal(0, CInt(Gt("SELECT COUNT(*) FROM UserActivity WHERE StationName = 'C7-HELD-STATION'")))
        End Using
    End Sub

End Class
