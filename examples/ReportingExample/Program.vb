Imports System.Threading
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Threading

''' <summary>
''' How a station program uses the library's connection managers against the running service
''' (client endpoints in App.config): reports through CoreReportingClientControl, and the station
''' sign-in of CoreClientControl, which the licence check refuses. Argument: the station's serial
''' number (default: this machine's name).
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        Dim reports As New CoreReportingClientControl("netTcp_CoreReporting")
        Dim carts As CartListResponse = Nothing
        Try
            reports.GetCartList(carts)
        Catch ex As Exception
            ' The report wrappers let a failed call through to the caller.
            Console.WriteLine("Service not reachable: {0}", ex.Message)
            Return 1
        End Try
        Console.WriteLine("Carts in process: {0} ({1})", carts.CartList.Count, carts.ErrCode)
        Dim backOrders As BackOrderItemListResponse = Nothing
        reports.GetCurrentBackOrderItems(backOrders)
        Console.WriteLine("Items on back order: {0} ({1})", backOrders.ItemList.Count, backOrders.ErrCode)
        Dim activity As UserActivityListResponse = Nothing
        reports.GetUserActivityByDateRange(Date.Today.AddDays(-7), Date.Today, activity)
        Console.WriteLine("User activity in the last 7 days: {0} ({1})", activity.ActivityList.Count, activity.ErrCode)
        For Each a In activity.ActivityList
            Console.WriteLine("  {0:g}  {1,-12} {2,-10} {3}", a.ActivityTime, a.StationName, a.SalesOrder, a.Data)
        Next

        ' The station manager signs in on its own thread; the first attempt comes within its 5 s
        ' retry interval and the refusal arrives through AuthenticationChanged and LastErrorCode.
        Dim station As New CoreClientControl()
        Dim answered As New ManualResetEvent(False)
        AddHandler station.AuthenticationChanged,
            Sub(sender, auth)
                Console.WriteLine("Station sign-in answered: {0}", auth.ErrCode)
                answered.Set()
            End Sub
        station.Restart("netTcp_Core", If(args.Length > 0, args(0), Environment.MachineName))
        station.Start()
        answered.WaitOne(15000)
        ' The event fires before the manager stores LastErrorCode, so it is read once the thread ends.
        ThreadManager.ShutdownThreads(5000, station)
        Console.WriteLine("LastErrorCode: {0}, connected: {1}", station.LastErrorCode, station.IsConnected)
        Return 0
    End Function

End Module
