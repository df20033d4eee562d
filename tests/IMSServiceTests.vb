Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS

''' <summary>
''' The warehouse inventory jobs of ICoreIMSService through 003's IMSCoreClient and the
''' hosted IMS service, on rows each test makes in the SQL Server stand-in. Sign-in refuses by
''' design, so each test's station row already holds its IMS auth token, as a signed-in station's
''' would. Keys starting I13 are these tests'.
''' </summary>
<Collection("service")>
Public Class IMSServiceTests

    Private Const Endpoint As String = "netTcp_CoreIMS"
    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    ''' <summary>A station row holding an IMS auth token; returns the token.</summary>
    Private Function SignedInStation(name As String) As String
        Dim token = "I13-TOKEN-" & name
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name, IMSAuthToken) VALUES (@n, @t)", "@n", name, "@t", token)
        Return token
    End Function

    Private Function Count(sql As String, ParamArray nameValues() As Object) As Integer
        Return CInt(Fx.Exec("GalaxyTrack", sql, nameValues))
    End Function

    <Fact>
    Public Sub SignedInStationReportsStatusListsUsersAndLogsOff()
        Dim token = SignedInStation("I13-I1")
        Fx.Exec("GalaxyTrack", "INSERT INTO Users (UserName) VALUES ('I13-Operator')")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.Contains(ims.GetUserList().UserList, Function(u) u.UserName = "I13-Operator")
            Assert.False(ims.SetStationStatus(token, New StationStatus With {.IsOnLine = True}).IsError)
            ims.StationLogOff(token)
            Assert.True(IsDBNull(Fx.Exec("GalaxyTrack", "SELECT IMSAuthToken FROM StationMaster WHERE Name = 'I13-I1'")))
            Assert.True(ims.SetStationStatus(token, New StationStatus).IsError)
        End Using
    End Sub

    <Fact>
    Public Sub SlotLocationsAreInsertedRetrievedUpdatedAndDeleted()
        Dim token = SignedInStation("I13-I2")
        Dim slot As New SlotLocation("I13S1", "R1", "S1", "L1", "Pick", "I13SEC", New List(Of String) From {"I13-ITEM-A", "I13-ITEM-B"})
        Fx.Exec("GalaxyTrack", "INSERT INTO LocationsCapacity (LocID) VALUES ('I13S1')")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.False(ims.InsertSlotLocation(token, slot).IsError)

            Dim picks = ims.RetrieveLocData(token, "I13S1", "Location_Pick")
            Assert.False(picks.IsError, picks.ErrMsg)
            Dim found = Assert.Single(picks.LocationList)
            Assert.Equal("I13SEC", found.Section)
            Assert.Equal({"I13-ITEM-A", "I13-ITEM-B"}, found.ReservedProducts.OrderBy(Function(i) i))

            ' The update and the delete reach the slot that the insert made.
            slot.SlotType = "Bulk"
            slot.ReservedProducts = New List(Of String) From {"I13-ITEM-C"}
            Dim updated = ims.UpdateSlotLocation(token, slot)
            Assert.False(updated.IsError, updated.ErrMsg)
            found = Assert.Single(ims.RetrieveLocData(token, "I13S1", "Location_Pick").LocationList)
            Assert.Equal("Bulk", found.SlotType)
            Assert.Equal({"I13-ITEM-A", "I13-ITEM-B", "I13-ITEM-C"}, found.ReservedProducts.OrderBy(Function(i) i))
            ' A second update of the same slot saves its products too.
            slot.SlotType = "Pick"
            slot.ReservedProducts = New List(Of String) From {"I13-ITEM-D"}
            updated = ims.UpdateSlotLocation(token, slot)
            Assert.False(updated.IsError, updated.ErrMsg)
            found = Assert.Single(ims.RetrieveLocData(token, "I13S1", "Location_Pick").LocationList)
            Assert.Equal("Pick", found.SlotType)
            Assert.Contains("I13-ITEM-D", found.ReservedProducts)

            Dim deleted = ims.DeleteLocData(token, "I13S1")
            Assert.False(deleted.IsError, deleted.ErrMsg)
            ' The deleted slot is answered as having no records.
            Assert.Equal(ErrorCode.InventoryHasNoRecords, ims.RetrieveLocData(token, "I13S1", "Location_Deposit").ErrCode)
            Assert.Equal(0, Count("SELECT COUNT(*) FROM LocationsCapacity WHERE LocID = 'I13S1'"))
        End Using
    End Sub

    <Fact>
    Public Sub ItemsItemMastersAndUnitsOfMeasureAreCreatedReadUpdatedAndDeleted()
        Dim token = SignedInStation("I13-I3")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.False(ims.CreateItemMaster(token, New ItemMaster("I13-ITEM-M", "Widget", "Vendor A")).IsError)
            Assert.False(ims.UpdateItemMaster(token, New ItemMaster("I13-ITEM-M", "Widget XL", "Vendor B")).IsError)
            Assert.Equal("Widget XL", ims.ReadItemMaster(token, "I13-ITEM-M").Item.Description)
            Assert.Contains(ims.ReadAllItemMasters(token).ItemList, Function(i) i.ItemID = "I13-ITEM-M" AndAlso i.Source = "Vendor B")
            Dim deposit = ims.RetrieveItemData(token, "I13-ITEM-M", "Location_Deposit")
            Assert.Equal("Widget XL", Assert.Single(deposit.ProductItemList).Item.Description)

            Assert.False(ims.CreateItemUnitMeasure(token, New ItemUnitMeasure With {.ItemID = "I13-ITEM-M", .UnitOfMeasure = "CASE", .conversionFactor = 12, .Barcode = "I13-BC-1"}).IsError)
            Dim um = Assert.Single(ims.ReadItemUnitMeasuresByItemId(token, "I13-ITEM-M").ItemList)
            Assert.Equal(12, um.conversionFactor)
            um.conversionFactor = 24
            Assert.False(ims.UpdateItemUnitMeasure(token, um).IsError)
            Assert.Equal(24, Assert.Single(ims.ReadItemUnitMeasuresByItemId(token, "I13-ITEM-M").ItemList).conversionFactor)
            Fx.Exec("GalaxyTrack", "INSERT INTO Inventory (ItemID, PalletID, Qty) VALUES ('I13-ITEM-M', 'I13-PAL-3', 5)")
            Dim onPallet = Assert.Single(ims.RetrieveItemData(token, "I13-PAL-3", "Multiple_Products").ProductItemList)
            Assert.Equal("CASE", onPallet.ItemUM.UnitOfMeasure)
            Assert.False(ims.DeleteItemUnitMeasure(token, um.umKey).IsError)
            Assert.Equal(ErrorCode.NoData, ims.ReadItemUnitMeasuresByItemId(token, "I13-ITEM-M").ErrCode)
            Assert.False(ims.DeleteItemData(token, "I13-ITEM-M").IsError)
            Assert.Equal(0, Count("SELECT COUNT(*) FROM ItemMaster WHERE ItemID = 'I13-ITEM-M'"))

            ' The older item calls write the itemm / itemum tables.
            Dim product As New ProductItem(New ItemMaster("I13-ITEM-P", "Old", "Src"), New ItemUnitMeasure With {.ItemID = "I13-ITEM-P", .UnitOfMeasure = "EA", .conversionFactor = 1, .Barcode = "I13-BC-2"})
#Disable Warning BC40000
            Assert.False(ims.InsertItemData(token, product).IsError)
            Assert.False(ims.InsertItemUMData(token, product).IsError)
#Enable Warning BC40000
            product.Item.Description = "New"
            product.ItemUM.conversionFactor = 6
            Assert.False(ims.UpdateItemData(token, product).IsError)
            Assert.Equal("New", Fx.Exec("GalaxyTrack", "SELECT itemdsc FROM itemm WHERE itemid = 'I13-ITEM-P'"))
            Assert.Equal(6, Count("SELECT convf FROM itemum WHERE barc = 'I13-BC-2'"))
        End Using
    End Sub

    <Fact>
    Public Sub PalletReceiptsAreInsertedRetrievedUpdatedAndDeleted()
        Dim token = SignedInStation("I13-I4")
        Dim receipt As New PalletReceipt("I13-PAL-4", "PO-I13", "Vendor A", 0, "ann", #5/6/2031 8:00:00 AM#)
        Fx.Exec("GalaxyTrack", "INSERT INTO PalletReceiptDetail (PalletID) VALUES ('I13-PAL-4')")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.False(ims.InsertPalletReceipt(token, receipt).IsError)
            Assert.Contains(ims.RetrieveReceiptData(token, Nothing).PalletReceiptList, Function(p) p.PalletID = "I13-PAL-4")

            receipt.Vendor = "Vendor B"
            receipt.PutAway = 1
            Dim updated = ims.UpdatePalletReceipt(token, receipt)
            Assert.False(updated.IsError, updated.ErrMsg)
            Dim one = Assert.Single(ims.RetrieveReceiptData(token, "I13-PAL-4").PalletReceiptList)
            Assert.Equal("Vendor B", one.Vendor)
            Assert.Equal(1, one.PutAway)
            Assert.Equal("ann", one.User)
            Assert.DoesNotContain(ims.RetrieveReceiptData(token, Nothing).PalletReceiptList, Function(p) p.PalletID = "I13-PAL-4")

            Assert.False(ims.DeletePalletReceipt(token, "I13-PAL-4").IsError)
            Assert.Equal(0, Count("SELECT COUNT(*) FROM PalletReceipt WHERE PalletID = 'I13-PAL-4'") + Count("SELECT COUNT(*) FROM PalletReceiptDetail WHERE PalletID = 'I13-PAL-4'"))
        End Using
    End Sub

    <Fact>
    Public Sub PalletLocationsAndHistoryAreInsertedRetrievedUpdatedAndDeleted()
        Dim token = SignedInStation("I13-I5")
        Dim move As New PalletLocation("I13-PAL-5", "DOCK", "I13-A1", "Stored", "ann", #5/7/2031 9:00:00 AM#, Nothing)
        Using ims As New IMSCoreClient(Endpoint)
            ' An inserted pallet location and history row are found by the retrieves.
            Assert.False(ims.InsertPalletLocation(token, move, False).IsError)
            Dim byPallet = ims.RetrievePalletLocData(token, "I13-PAL-5", "PalletID")
            Assert.False(byPallet.IsError, byPallet.ErrMsg)
            Assert.Equal("I13-A1", Assert.Single(byPallet.PalletLocationList).ToLocation)
            Assert.False(ims.InsertPalletLocation(token, New PalletLocation("I13-PAL-5", "I13-A1", "I13-H1", "Stored", "ann", #1/1/2099#, Nothing), True).IsError)
            Assert.Contains(ims.RetrievePalletLocHistData(token).PalletLocationList, Function(p) p.PalletID = "I13-PAL-5" AndAlso p.ToLocation = "I13-H1" AndAlso p.User = "ann")

            ' A move adds the pallet's latest location (and a history row); a report edit corrects it.
            move.FromLocation = "I13-A1"
            move.ToLocation = "I13-A2"
            Dim moved = ims.UpdatePalletLocation(token, move, False)
            Assert.False(moved.IsError, moved.ErrMsg)
            move.ToLocation = "I13-A3"
            Assert.False(ims.UpdatePalletLocation(token, move, True).IsError)
            Assert.Equal({"I13-A1", "I13-A3"}, ims.RetrievePalletLocData(token, "I13-PAL-5", "PalletID").PalletLocationList.Select(Function(p) p.ToLocation))
            Assert.Equal("I13-PAL-5", Assert.Single(ims.RetrievePalletLocData(token, "I13-A3", "ToLocation").PalletLocationList).PalletID)
            Assert.Contains(ims.RetrievePalletLocHistData(token).PalletLocationList, Function(p) p.PalletID = "I13-PAL-5" AndAlso p.ToLocation = "I13-A2")

            ' History after the date goes; earlier history stays.
            Assert.False(ims.DeletePalletHist(token, #6/1/2098#).IsError)
            Dim left = ims.RetrievePalletLocHistData(token).PalletLocationList.Where(Function(p) p.PalletID = "I13-PAL-5")
            Assert.Equal({"I13-A2"}, left.Select(Function(p) p.ToLocation))
        End Using
    End Sub

    <Fact>
    Public Sub InventoryIsInsertedRetrievedUpdatedAndDeleted()
        Dim token = SignedInStation("I13-I6")
        Fx.Exec("GalaxyTrack", "INSERT INTO IMSInventory (ItemID, Location, BINLocation, PalletID, Quantity) VALUES ('I13-ITEM-6', 'Bulk', 'I13-B6', 'I13-PAL-6', 40)")
        Fx.Exec("GalaxyTrack", "INSERT INTO IMSPalletLocation (PalletID, FromLocation, ToLocation, State, [User]) VALUES ('I13-PAL-6', 'DOCK', 'I13-B6', 'Stored', 'ann')")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.False(ims.InsertInventoryData(token, New Inventory With {.ItemID = "I13-ITEM-6", .Location = "I13-LOC6", .BINLocation = "I13-B6", .PalletID = "I13-PAL-6", .sQty = 7}).IsError)
            Dim inv = Assert.Single(ims.RetrieveInventoryData(token, "I13-PAL-6", Nothing).InventoryList)
            Assert.Equal(7, inv.sQty)
            Assert.Equal(inv.pk, Assert.Single(ims.RetrieveInventoryData(token, Nothing, "I13-LOC6").InventoryList).pk)
            Dim rowVer = ims.RetrieveRowVerData(token, CStr(inv.pk))
            Assert.False(rowVer.IsError, rowVer.ErrMsg)
            Assert.True(inv.RowVer = rowVer.InventoryItem.RowVer)

            Dim withLoc = Assert.Single(ims.RetrieveInventoryWithPalletLocationByItemId(token, New List(Of String) From {"I13-ITEM-6"}))
            Dim row = Assert.Single(withLoc.ItemList)
            Assert.Equal(40, row.InvRec.sQty)
            Assert.Equal("DOCK", row.PalletLocRec.FromLocation)

            inv.sQty = 9
            Dim upd = ims.UpdateInventoryData(token, inv)
            Assert.False(upd.IsError, upd.ErrMsg)
            Dim after = ims.RetrieveRowVerData(token, CStr(inv.pk)).InventoryItem
            Assert.Equal(9, after.sQty)
            Assert.False(inv.RowVer = after.RowVer)

            Assert.False(ims.DeleteItemInventoryRecord(token, inv.pk).IsError)
            Assert.Equal(ErrorCode.NoDataFound, ims.RetrieveInventoryData(token, "I13-PAL-6", Nothing).ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub IMSActivityIsInsertedRetrievedAndLogged()
        Dim token = SignedInStation("I13-I7")
        Dim act As New IMSActivityRecord With {.Timestamp = #7/8/2031 10:00:00 AM#, .TransactionType = "Move", .Activity = "Deposit",
            .BINLocation = "I13-B7", .PalletID = "I13-PAL-7", .ItemID = "I13-ITEM-7", .Quantity = 12, .Comment = "ok", .User = "I13-user7"}
        Using ims As New IMSCoreClient(Endpoint)
            Assert.False(ims.InsertIMSActivityRecord(token, act).IsError)
            Dim byItem = ims.RetrieveIMSActivityRecord(token, "I13-ITEM-7", Date.MinValue, Date.MinValue, "ItemID")
            Assert.False(byItem.IsError, byItem.ErrMsg)
            Dim rec = Assert.Single(byItem.ActivityList)
            Assert.Equal("I13-B7", rec.BINLocation)
            Assert.Equal(12, rec.Quantity)
            Dim byUser = ims.RetrieveIMSActivityRecord(token, "I13-user7", Date.MinValue, Date.MinValue, "User")
            Assert.False(byUser.IsError, byUser.ErrMsg)
            Assert.Equal("I13-PAL-7", Assert.Single(byUser.ActivityList).PalletID)
            Assert.Contains(ims.RetrieveIMSActivityRecord(token, Nothing, #7/8/2031#, #7/8/2031#, "TimeDate").ActivityList, Function(a) a.ItemID = "I13-ITEM-7")
            Dim bySlot = ims.RetrieveIMSActivityRecord(token, "I13-B7", Date.MinValue, Date.MinValue, "Slot")
            Assert.False(bySlot.IsError, bySlot.ErrMsg)
            Assert.Equal("I13-ITEM-7", Assert.Single(bySlot.ActivityList).ItemID)

            Dim logged = ims.LogActivity(token, New UserActivity(UserActivity.ActivityType.PickOpenSO, 0, "I13SO7"))
            Assert.False(logged.IsError, logged.ErrMsg)
            Assert.Equal("I13-I7", Fx.Exec("GalaxyTrack", "SELECT StationName FROM UserActivity WHERE SalesOrder = 'I13SO7'"))
        End Using
    End Sub

    <Fact>
    Public Sub BackOrdersByItemWorkAndTheHiddenSqlJobsStop()
        Dim token = SignedInStation("I13-I9")
        Fx.Exec("GalaxyTrack", "INSERT INTO OoSalesOrder (SOKey, TranNo, BackOrdered, BackOrderedDate, Status, CustName, CustID) VALUES (139001, 'I13SO9', 1, @d, 3, 'I13 Customer', 'I13CUST')", "@d", #8/1/2031#)
        Fx.Exec("GalaxyTrack", "INSERT INTO OoSalesOrderDetail (SOLineItemKey, SOKey, ItemID, QtyOrdered, QtyShipped) VALUES (1390011, 139001, 'I13-ITEM-9', 10, 4)")
        Using ims As New IMSCoreClient(Endpoint)
            Dim byItem = ims.GetBackOrdersByItemId(token, "I13-ITEM-9")
            Assert.False(byItem.IsError, byItem.ErrMsg)
            Dim bo = Assert.Single(byItem.ItemList)
            Assert.Equal("I13SO9", bo.TranNo)
            Assert.Equal(6.0, bo.QtyBO)

            ' Both rest on hidden SQL (GalaxyTrackCoreIMSService.BackOrdersAndActivity.vb): the empty command fails.
            Dim current = ims.GetCurrentBackOrderItems(token)
            Assert.Equal(ErrorCode.SQLError, current.ErrCode)
            Assert.Equal("Error reading Back Order data.", current.ErrMsg)
            Assert.Equal(ErrorCode.ERR_SHIPPER, ims.SetBackOrdertoPickState(token, 139001).ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub WrongTokenIsRefusedAndWritesNothing()
        SignedInStation("I13-TOK")
        Using ims As New IMSCoreClient(Endpoint)
            Dim reply = ims.InsertInventoryData("I13-WRONG-TOKEN", New Inventory With {.ItemID = "I13-ITEM-X", .sQty = 1})
            Assert.Equal(ErrorCode.NotActivated, reply.ErrCode)
            Assert.Equal(ErrorCode.NotActivated, ims.GetBackOrdersByItemId("I13-WRONG-TOKEN", "I13-ITEM-X").ErrCode)
        End Using
        Assert.Equal(0, Count("SELECT COUNT(*) FROM Inventory WHERE ItemID = 'I13-ITEM-X'"))
    End Sub

    <Fact>
    Public Sub MissingRecordsAnswerNotFound()
        Dim token = SignedInStation("I13-MISS")
        Using ims As New IMSCoreClient(Endpoint)
            Assert.Equal(ErrorCode.ErrNotFound, ims.ReadItemMaster(token, "I13-NO-ITEM").ErrCode)
            Assert.Equal(ErrorCode.ErrNotFound, ims.DeleteItemInventoryRecord(token, 9139139).ErrCode)
            Assert.Equal(ErrorCode.NoDataFound, ims.RetrieveRowVerData(token, "9139139").ErrCode)
            Assert.Equal(ErrorCode.InventoryHasNoRecords, ims.RetrieveIMSActivityRecord(token, "I13-NO-ITEM", Date.MinValue, Date.MinValue, "ItemID").ErrCode)
            Assert.Equal(ErrorCode.Database_No_Items_Returned, ims.RetrievePalletLocData(token, "I13-NO-PAL", "PalletID").ErrCode)
            Assert.Equal(ErrorCode.Database_No_Items_Returned, ims.RetrieveItemData(token, "I13-NO-ITEM", "Location_Deposit").ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub TransferMovesTheQuantityAndDeletesTheEmptiedRow()
        Dim token = SignedInStation("I13-TRF")
        Fx.Exec("GalaxyTrack", "INSERT INTO Inventory (ItemID, BINLocation, Qty) VALUES ('I13-ITEM-T', 'I13-FROM', 5)")
        Fx.Exec("GalaxyTrack", "INSERT INTO Inventory (ItemID, BINLocation, Qty) VALUES ('I13-ITEM-T', 'I13-TO', 3)")
        Dim fromPk = Count("SELECT pk FROM Inventory WHERE BINLocation = 'I13-FROM'")
        Dim toPk = Count("SELECT pk FROM Inventory WHERE BINLocation = 'I13-TO'")
        Using ims As New IMSCoreClient(Endpoint)
            Dim moved = ims.TransferInventoryData(token, New Inventory With {.pk = fromPk, .sQty = 5}, New Inventory With {.pk = toPk, .sQty = 3})
            Assert.False(moved.IsError, moved.ErrMsg)
        End Using
        Assert.Equal(8, Count("SELECT Qty FROM Inventory WHERE pk = @k", "@k", toPk))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM Inventory WHERE pk = @k", "@k", fromPk))
    End Sub

End Class
