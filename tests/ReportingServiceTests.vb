''' <summary>
''' The reports of ICoreReporting through 003's client and the hosted reporting service, on rows
''' each test makes in the SQL Server stand-in (keys and dates starting R15 / year 2031 are theirs).
''' </summary>
<Collection("service")>
Public Class ReportingServiceTests

    Private Const Endpoint As String = "netTcp_CoreReporting"
    Private ReadOnly Fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        Me.Fx = fx
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    Private Function AddUser(name As String) As Integer
        Fx.Exec("GalaxyTrack", "INSERT INTO Users (UserName) VALUES (@n)", "@n", name)
        Return CInt(Fx.Exec("GalaxyTrack", "SELECT UserID FROM Users WHERE UserName = @n", "@n", name))
    End Function

    Private Sub AddActivity(time As Date, actType As String, userId As Integer, so As String, cust As String, data As String)
        Fx.Exec("GalaxyTrack", "INSERT INTO UserActivity (ActivityTime, ActType, UserID, StationName, SalesOrder, CustID, Data) VALUES (@t, @a, @u, 'R15-STN', @s, @c, @d)",
                "@t", time, "@a", actType, "@u", userId, "@s", so, "@c", cust, "@d", data)
    End Sub

    Private Sub AddBackOrder(soKey As Integer, tranNo As String, boDate As Date, ParamArray itemOrderedShipped() As Object)
        Fx.Exec("GalaxyTrack", "INSERT INTO OoSalesOrder (SOKey, TranNo, TranDate, BackOrdered, BackOrderedDate, Status, CustName, CustID, CustPONo) VALUES (@k, @t, @d, 1, @b, 3, 'R15 Customer', 'R15CUST', 'PO-R15')",
                "@k", soKey, "@t", tranNo, "@d", boDate.AddDays(-1), "@b", boDate)
        For i = 0 To itemOrderedShipped.Length - 1 Step 3
            Fx.Exec("GalaxyTrack", "INSERT INTO OoSalesOrderDetail (SOLineItemKey, SOKey, ItemID, QtyOrdered, QtyShipped) VALUES (@l, @k, @i, @o, @s)",
                    "@l", soKey * 10 + i, "@k", soKey, "@i", itemOrderedShipped(i), "@o", itemOrderedShipped(i + 1), "@s", itemOrderedShipped(i + 2))
        Next
    End Sub

    <Fact>
    Public Sub UserActivityReportsBySalesOrderCustomerDateRangeAndDataField()
        Dim uid = AddUser("R15-Ann")
        AddActivity(#3/4/2031 10:00:00 AM#, "PickOpenSO", uid, "R15A1", "R15CUST1", "tote R15T9")
        AddActivity(#3/5/2031 11:00:00 AM#, "PickCompleteSO", uid, "R15A1", "R15CUST1", Nothing)
        AddActivity(#3/9/2031 9:00:00 AM#, "PackOpenSO", uid, "R15A2", "R15CUST1", Nothing)
        Dim reports As New CoreReportingClientControl(Endpoint)
        Dim reply As UserActivityListResponse = Nothing

        Assert.True(reports.GetUserActivityBySalesOrderNumber("15A1", reply))
        Assert.Equal(2, reply.ActivityList.Count)
        Dim first = reply.ActivityList(0)
        Assert.Equal(UserActivity.ActivityType.PickOpenSO, first.Activity)
        Assert.Equal(#3/4/2031 10:00:00 AM#, first.ActivityTime)
        Assert.Equal("R15-Ann", first.UserName)
        Assert.Equal("R15-STN", first.StationName)
        Assert.Equal("R15CUST1", first.CustID)
        Assert.Equal("tote R15T9", first.Data)
        Assert.Equal(UserActivity.ActivityType.PickCompleteSO, reply.ActivityList(1).Activity)

        Assert.True(reports.GetUserActivityByCustomerNumber("R15CUST1", #3/4/2031#, #3/5/2031#, reply))
        Assert.Equal({"R15A1", "R15A1"}, reply.ActivityList.Select(Function(a) a.SalesOrder))

        Assert.True(reports.GetUserActivityByDateRange(#3/5/2031#, #3/9/2031#, reply))
        Assert.Equal({"PickCompleteSO", "PackOpenSO"}, reply.ActivityList.Select(Function(a) a.ActTypeAsCode))

        Assert.True(reports.GetUserActivityByDataField("R15T9", #3/1/2031#, #3/31/2031#, reply))
        Assert.Equal("R15A1", reply.ActivityList.Single().SalesOrder)
    End Sub

    <Fact>
    Public Sub BackOrderReportsListItemsDaysAndCountsPerOrderAndItem()
        Dim boDate = Date.Today.AddDays(-5)
        AddBackOrder(915001, "R15B1", boDate, "R15-ITEM-A", 10, 4, "R15-ITEM-B", 3, 3)
        AddBackOrder(915002, "R15B2", boDate, "R15-ITEM-A", 2, 0)
        Fx.Exec("GalaxyTrack", "INSERT INTO IMSInventory (ItemID, Quantity) VALUES ('R15-ITEM-A', 7)")

        Dim reply As BackOrderItemListResponse = Nothing
        Assert.True(New CoreReportingClientControl(Endpoint).GetCurrentBackOrderItems(reply))
        Dim items = reply.ItemList.Where(Function(i) i.TranNo.StartsWith("R15B")).ToList()
        Assert.Equal({"R15B1", "R15B2"}, items.Select(Function(i) i.TranNo))
        Assert.Equal(915001, items(0).SOKey)
        Assert.Equal("R15-ITEM-A", items(0).ItemID)
        Assert.Equal("R15 Customer", items(0).CustName)
        Assert.Equal(6.0, items(0).QtyBO)
        Assert.Equal(5, items(0).DaysOnBO)
        Assert.Equal(7.0, items(0).InventoryQtyOnHand)

        Using client As New CoreReportingClient(Endpoint)
            Dim days = client.GetDaysOnBackorderReport(1, Date.Today).Single(Function(r) r.SalesOrder = "R15B1")
            Assert.Equal("5", days.DaysOnBackorder)
            Assert.Equal("3", days.Status)
            Assert.Equal(boDate, CDate(days.BackOrderedDate))

            Dim perOrder = client.GetBOReport(1).Where(Function(r) r.SalesOrder.StartsWith("R15B"))
            Assert.Equal({"R15B1:1", "R15B2:1"}, perOrder.Select(Function(r) r.SalesOrder & ":" & r.Count).OrderBy(Function(s) s))
            Assert.Equal(2, client.GetBOReport(2).Single(Function(r) r.SalesOrder = "R15-ITEM-A").Count)
        End Using
    End Sub

    <Fact>
    Public Sub CartListHoldsTheCartsAssignedToAShipment()
        Fx.Exec("GalaxyTrack", "INSERT INTO OoCart (CartID, ShipKey, Status, CreateDate) VALUES ('R15-CART1', 91501, 1, @d)", "@d", #6/1/2031 8:00:00 AM#)
        Fx.Exec("GalaxyTrack", "INSERT INTO OoCart (CartID, ShipKey, Status) VALUES ('R15-CART2', NULL, 0)")

        Dim reply As CartListResponse = Nothing
        Assert.True(New CoreReportingClientControl(Endpoint).GetCartList(reply))
        Dim cart = reply.CartList.Single(Function(c) c.CartId.StartsWith("R15-"))
        Assert.Equal("R15-CART1", cart.CartId)
        Assert.Equal(91501, cart.ShipKey)
        Assert.Equal(1, CInt(cart.Status))
        Assert.Equal(#6/1/2031 8:00:00 AM#, cart.CreateDate)
    End Sub

    <Fact>
    Public Sub PickReportsCountEachOperatorsPickActivityOfTheDay()
        Dim uid = AddUser("R15-Picker")
        Fx.Exec("GalaxyTrack", "INSERT INTO OoSalesOrder (SOKey, TranNo, ShipPriority) VALUES (915101, 'R15P1', 915)")
        AddActivity(#6/2/2031 8:00:00 AM#, "PickOpenSO", uid, "R15P1", Nothing, Nothing)
        AddActivity(#6/2/2031 3:00:00 PM#, "PickOpenSO", uid, "R15P1", Nothing, Nothing)
        AddActivity(#6/2/2031 4:00:00 PM#, "PickCompleteSO", uid, "R15P1", Nothing, Nothing)
        AddActivity(#6/3/2031 8:00:00 AM#, "PickOpenSO", uid, "R15P1", Nothing, Nothing)

        Using client As New CoreReportingClient(Endpoint)
            Dim entry = client.GetPickReport(1, #6/2/2031#, 915).Single()
            Assert.Equal("R15-Picker", entry.UserName)
            Assert.Equal(2, entry.Count)
            Assert.Equal(#6/2/2031#, CDate(entry.ActivityDate))
            Assert.Equal(1, client.GetPickReport(9, #6/2/2031#, 915).Single().Count)
            Assert.Empty(client.GetPickReport(1, #6/2/2031#, 916))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownPickReportTypeGivesAnEmptyList()
        Using client As New CoreReportingClient(Endpoint)
            Assert.Empty(client.GetPickReport(10, #6/2/2031#, 915))
        End Using
    End Sub

    <Fact>
    Public Sub StationRegisteredTwiceHoldsBackTheBackOrderItems()
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name) VALUES ('R15-TWICE')")
        Fx.Exec("GalaxyTrack", "INSERT INTO StationMaster (Name) VALUES ('R15-TWICE')")
        Try
            Dim reply As BackOrderItemListResponse = Nothing
            Assert.False(New CoreReportingClientControl(Endpoint).GetCurrentBackOrderItems(reply))
            Assert.Equal(ErrorCode.DatabaseError, reply.ErrCode)
            Assert.Empty(reply.ItemList)
        Finally
            Fx.Exec("GalaxyTrack", "DELETE FROM StationMaster WHERE Name = 'R15-TWICE'")
        End Try
    End Sub

End Class
