' Serves the ICoreReporting reports by opening a SQL Server connection per call, running one
' stored procedure or SQL query, and turning each result row into a report object in a list. Each
' public method is a thin wrapper: it starts a stopwatch, opens a connection through
' GalaxyTrackCoreService.OpenConnection, and passes the open connection to a Private or Friend
' overload of the same name. That overload fills a ByRef list and returns True or False. The first
' six wrappers return a response object that starts in the still-in-progress state and is then
' cleared or given an error code; the last three return the bare list. Each wrapper disposes its
' connection at the end of its Using block and then logs the elapsed milliseconds at Info level.
Imports System.Data.SqlClient
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger

''' <summary>
''' Has no fields, so all state lives in locals and concurrent calls on one instance share no
''' connection or list.
''' </summary>
Public Class GalaxyTrackCoreReporting
    Implements ICoreReporting

    ''' <summary>
    ''' Returns the activity rows for one sales order. A connection failure and a query failure both
    ''' give ERR_DB_ERROR but with different messages (MSG_CONNECTION_FAILED and MSG_CORE_DB_ERROR),
    ''' so a caller can still tell them apart.
    ''' </summary>
    Public Function GetUserActivityBySalesOrderNumber(ByVal SalesOrderNbr As String) As UserActivityListResponse Implements ICoreReporting.GetUserActivityBySalesOrderNumber

        ' Started before the client address lookup and the connection open, so the logged time
        ' covers connection setup as well as the query.
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        ' Starts as still-in-progress; every branch below replaces that with ClearError or a
        ' specific SetError before the response is returned.
        Dim Response As New UserActivityListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                ' Resolves to the private overload by its connection-first signature.
                ' Response.ActivityList is passed ByRef, so the list that overload creates ends up
                ' in the response. On failure that list keeps any rows read before the error.
                If GetUserActivityBySalesOrderNumber(MyConnection, SalesOrderNbr, Response.ActivityList) Then
                    Response.ClearError()
                Else
                    Response.SetError(ERR_DB_ERROR, MSG_CORE_DB_ERROR)
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        ' Stopped after the Using block ends, so the time also includes disposing the connection.
        sw.Stop()
        ' Logs the caller address, the order number and the duration, so slow lookups can be
        ' traced to a client.
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN,
                         ClientAddress, SalesOrderNbr, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' Same wrapper pattern as the sales-order lookup, narrowed to one customer and a date range.
    ''' The dates are passed on unchanged and are formatted only inside the private overload.
    ''' </summary>
    Public Function GetUserActivityByCustomerNumber(ByVal CustNbr As String, ByVal BeginDate As Date, ByVal EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByCustomerNumber

        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        Dim Response As New UserActivityListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                If GetUserActivityByCustomerNumber(MyConnection, CustNbr, BeginDate, EndDate, Response.ActivityList) Then
                    Response.ClearError()
                Else
                    Response.SetError(ERR_DB_ERROR, MSG_CORE_DB_ERROR)
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        ' Five-value message: address, customer, both dates and elapsed milliseconds.
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN5,
                         ClientAddress, CustNbr, BeginDate, EndDate, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' Same wrapper pattern with only a date range as the filter.
    ''' </summary>
    Public Function GetUserActivityByDateRange(ByVal BeginDate As Date, ByVal EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByDateRange
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        Dim Response As New UserActivityListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                If GetUserActivityByDateRange(MyConnection, BeginDate, EndDate, Response.ActivityList) Then
                    Response.ClearError()
                Else
                    Response.SetError(ERR_DB_ERROR, MSG_CORE_DB_ERROR)
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        ' Four-value message: address, both dates and elapsed milliseconds.
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN4,
                         ClientAddress, BeginDate, EndDate, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' DataField is forwarded as given; the private overload adds the wildcards around it.
    ''' </summary>
    Public Function GetUserActivityByDataField(ByVal DataField As String, ByVal BeginDate As Date, ByVal EndDate As Date) As UserActivityListResponse Implements ICoreReporting.GetUserActivityByDataField
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        Dim Response As New UserActivityListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                If GetUserActivityByDataField(MyConnection, DataField, BeginDate, EndDate, Response.ActivityList) Then
                    Response.ClearError()
                Else
                    Response.SetError(ERR_DB_ERROR, MSG_CORE_DB_ERROR)
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN5,
                         ClientAddress, DataField, BeginDate, EndDate, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' Runs a gate check before loading. When TEST_MULTI_PROCESS_STATION does not return zero, or
    ''' fails, no items are loaded and the response carries MSG_MULTI_PROCESS_STATION instead.
    ''' </summary>
    Public Function GetCurrentBackOrderItems() As BackOrderItemListResponse Implements ICoreReporting.GetCurrentBackOrderItems
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        Dim Response As New BackOrderItemListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                ' The gate and the load run one after the other on the same open connection, and
                ' the load runs only when the gate passes. Example: a scalar of 0 gives True, so
                ' items load; a scalar of 2 gives False, so the station error is set.
                If Not IsProcedureScalarZero(MyConnection) Then
                    Response.SetError(ERR_DB_ERROR, MSG_MULTI_PROCESS_STATION)
                ElseIf LoadBackOrderItems(MyConnection, Response.ItemList) Then
                    Response.ClearError()
                Else
                    ' A load failure gets its own message, distinct from the gate failure and the
                    ' connection failure.
                    Response.SetError(ERR_DB_ERROR, MSG_GET_CURRENT_BO_ITEM_ERR)
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN1,
                         ClientAddress, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' Returns the in-process carts. The test is written negated, so the error branch comes first,
    ''' but the mapping is the same as the other wrappers: False gives
    ''' MSG_GET_IN_PROCESS_CARTS_FAILED and True clears the error.
    ''' </summary>
    Public Function GetCartList() As CartListResponse Implements ICoreReporting.GetCartList
        Dim sw As Stopwatch = Stopwatch.StartNew
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress
        Dim Response As New CartListResponse(ERR_STILL_IN_PROGRESS, MSG_STILL_IN_PROGRESS)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                If Not GetCartList(MyConnection, Response.CartList) Then
                    Response.SetError(ERR_DB_ERROR, MSG_GET_IN_PROCESS_CARTS_FAILED)
                Else
                    Response.ClearError()
                End If
            Else
                Response.SetError(ERR_DB_ERROR, MSG_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN1,
                         ClientAddress, sw.ElapsedMilliseconds.ToString)

        Return Response
    End Function

    ''' <summary>
    ''' Unlike the wrappers above, returns the bare list with no status. The list is Nothing when
    ''' the connection cannot be opened, and an empty or partly filled list when the query fails. No
    ''' client address is captured or logged here.
    ''' </summary>
    Public Function GetPickReport(ByVal ReportType As System.Int32, ByVal ReportDate As System.DateTime, ByVal ShippingPriority As Integer) As System.Collections.Generic.List(Of PickOrder) Implements ICoreReporting.GetPickReport
        Dim sw As Stopwatch = Stopwatch.StartNew

        ' Left unassigned until the private overload creates it, so it is still Nothing on the
        ' connection-failure branch.
        Dim PickList As List(Of PickOrder)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                ' The Boolean result is not inspected, so the query outcome shows only in the log
                ' written by the overload.
                Call GetPickReport(MyConnection, ReportType, ReportDate, ShippingPriority, PickList)
            Else
                ' Logged at Error level because there is no response object to carry the failure
                ' back.
                AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        ' Logs only the elapsed milliseconds, with no client or input values.
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN, sw.ElapsedMilliseconds.ToString)
        Return PickList

    End Function

    ''' <summary>
    ''' Same contract as GetPickReport: Nothing on connection failure, otherwise the list built by
    ''' the private overload. ReportType is forwarded, but the overload runs one procedure whatever
    ''' its value.
    ''' </summary>
    Public Function GetDaysOnBackorderReport(ByVal ReportType As System.Int32, ByVal ReportDate As System.DateTime) As System.Collections.Generic.List(Of DaysOnBackorderReport) Implements ICoreReporting.GetDaysOnBackorderReport
        Dim sw As Stopwatch = Stopwatch.StartNew

        Dim ReportList As List(Of DaysOnBackorderReport)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                Call GetDaysOnBackorderReport(MyConnection, ReportType, ReportDate, ReportList)
            Else
                AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN, sw.ElapsedMilliseconds.ToString)
        Return ReportList

    End Function

    ''' <summary>
    ''' Same contract as the other report wrappers; ReportType chooses between the per-order and the
    ''' per-item backorder procedures.
    ''' </summary>
    Public Function GetBOReport(ByVal ReportType As System.Int32) As System.Collections.Generic.List(Of BOReport) Implements ICoreReporting.GetBOReport
        Dim sw As Stopwatch = Stopwatch.StartNew

        Dim ReportList As List(Of BOReport)

        Using MyConnection As New SqlClient.SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            Dim Result As String = ""

            If GalaxyTrackCoreService.OpenConnection(MyConnection, Result) Then
                Call GetBOReport(MyConnection, ReportType, ReportList)
            Else
                AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_CONNECTION_FAILED)
            End If
        End Using

        sw.Stop()
        AppLogger.LogMsg(LogLevel.Info, EMSG_INFO_FUNCTION_EXEC_LEN, sw.ElapsedMilliseconds.ToString)
        Return ReportList

    End Function
#Region "Internal functions"
    ''' <summary>
    ''' Friend and Shared, so other types in the assembly can run the same gate without an instance.
    ''' Returns True only when the scalar from TEST_MULTI_PROCESS_STATION compares equal to 0. Any
    ''' exception is logged at Fatal level and gives False, so the caller treats an error the same
    ''' as a failed check.
    ''' </summary>
    Friend Shared Function IsProcedureScalarZero(ByVal s As SqlClient.SqlConnection) As Boolean
        Dim result As Boolean = False

        ' Using disposes only the command; the connection stays open for the caller's next step on
        ' it.
        Using MyCommand As SqlClient.SqlCommand = s.CreateCommand()
            Try
                MyCommand.CommandType = CommandType.StoredProcedure
                MyCommand.CommandText = "TEST_MULTI_PROCESS_STATION"
                ' ExecuteScalar yields the first column of the first row as an Object, and that
                ' value is compared with 0 here.
                result = (MyCommand.ExecuteScalar() = 0)
            Catch ex As Exception
                result = False
                AppLogger.LogMsg(LogLevel.Fatal, EMSG_ERR_TEST_MULTI_PROCESS, ex.Message)
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Friend and Shared like the gate. Runs the SQL_GET_CURRENT_BO_ITEMS text and maps each row to
    ''' a BackOrderItem. Returns True only after the reader is exhausted. An exception mid-read logs
    ''' EMSG_ERR_GET_CURRENT_BO_ITEMS and returns False, but rows already added stay in the list.
    ''' </summary>
    Friend Shared Function LoadBackOrderItems(ByVal s As SqlConnection, ByRef result As List(Of BackOrderItem)) As Boolean
        Dim ret As Boolean = False

        ' Assigned before the Try, so the caller gets a new list rather than its previous contents
        ' even when the command fails at once.
        result = New List(Of BackOrderItem)

        Try
            Using MyCommand As New SqlCommand(SQL_GET_CURRENT_BO_ITEMS, s)
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader()
                    While MyReader.Read
                        Dim Item As New BackOrderItem
                        ' Each column goes through a Get*Value helper with a per-type second
                        ' argument: 0 for numbers, Date.MinValue for dates and Nothing for
                        ' strings.
                        Item.SOKey = GetIntegerValue(MyReader(FIELDNAME_SOKEY), 0)
                        Item.CustName = GetStringValue(MyReader(FIELDNAME_CUSTNAME), Nothing, True)
                        Item.CustID = GetStringValue(MyReader(FIELDNAME_CUSTID), Nothing, True)
                        Item.CustPONo = GetStringValue(MyReader(FIELDNAME_CUSTPONO), Nothing, True)
                        Item.TranNo = GetStringValue(MyReader(FIELDNAME_TRANNO), Nothing, True)
                        Item.TranDate = GetDateValue(MyReader(FIELDNAME_TRANDATE), Date.MinValue)
                        Item.ItemID = GetStringValue(MyReader(FIELDNAME_ITEMID), Nothing, True)
                        Item.QtyOrdered = GetDoubleValue(MyReader(FIELDNAME_QTYORDERED), 0)
                        Item.QtyPicked = GetDoubleValue(MyReader(FIELDNAME_QTYPICKED), 0)
                        Item.QtyPacked = GetDoubleValue(MyReader(FIELDNAME_QTYPACKED), 0)
                        Item.QtyShipped = GetDoubleValue(MyReader(FIELDNAME_QTYSHIPPED), 0)
                        Item.QtyBO = GetDoubleValue(MyReader(FIELDNAME_QTYBO), 0)
                        Item.DaysOnBO = GetIntegerValue(MyReader(FIELDNAME_DAYSONBO), 0)
                        Item.Custom = GetStringValue(MyReader(FIELDNAME_CUSTOM), Nothing, True)
                        Item.PONumber = GetStringValue(MyReader(FIELDNAME_PNBR), Nothing, True)
                        ' ETA, PONumber, Vendor and POQtyOrd are read with GetStringValue into
                        ' string properties, unlike the quantity columns above, which use
                        ' GetDoubleValue.
                        Item.ETA = GetStringValue(MyReader(FIELDNAME_PETADATE), Nothing, True)
                        Item.Vendor = GetStringValue(MyReader(FIELDNAME_VENDORNAME), Nothing, True)
                        Item.POQtyOrd = GetStringValue(MyReader(FIELDNAME_POQTYORD), Nothing, True)
                        Item.InventoryQtyOnHand = GetDoubleValue(MyReader(FIELDNAME_ITEMQTYONHAND), 0)
                        Item.InventoryQtyAvailable = GetDoubleValue(MyReader(FIELDNAME_QTYAVAIL), 0)
                        result.Add(Item)
                    End While
                    ' Set only after the loop ends, so True means every row was read.
                    ret = True
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_CURRENT_BO_ITEMS, ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Fills ActivityList from the sales-order procedure. The same SO_NBR constant names both the
    ''' input parameter and the output column read below.
    ''' </summary>
    Private Function GetUserActivityBySalesOrderNumber(ByVal MyConnection As SqlClient.SqlConnection,
                                                        ByVal SalesOrderNbr As String,
                                                        ByRef ActivityList As List(Of UserActivity)) As Boolean
        Dim ret As Boolean = False

        ' Replaced before the Try, so the response list is new on every call, even when the
        ' command fails.
        ActivityList = New List(Of UserActivity)

        Try
            Using MyCommand As New SqlCommand(STSP_GET_USER_ACTIVITY_BY_SALES_ORDER, MyConnection)
                MyCommand.Parameters.Add(AsSqlParameter(SO_NBR, SalesOrderNbr, 10, False))
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader()
                    While MyReader.Read
                        Dim Activity As New UserActivity

                        ' The seven column mappings are the same in all four activity loaders, so
                        ' a change to the UserActivity columns has to be repeated in each one.
                        Activity.ActivityTime = GetDateValue(MyReader(ACT_TIME), Date.MinValue)
                        ' The activity type goes through SetActType rather than a plain property
                        ' assignment, so UserActivity receives the raw string.
                        Activity.SetActType(GetStringValue(MyReader(ACT_TYPE), Nothing, True))
                        Activity.UserName = GetStringValue(MyReader(USER_NAME), Nothing, True)
                        Activity.StationName = GetStringValue(MyReader(STATION_NAME), Nothing, True)
                        Activity.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        Activity.CustID = GetStringValue(MyReader(CUST_ID), Nothing, True)
                        Activity.Data = GetStringValue(MyReader(ACT_DATA), Nothing, True)
                        ActivityList.Add(Activity)
                    End While
                    ' True only after the last row. An exception mid-read returns False but leaves
                    ' the rows read so far in ActivityList.
                    ret = True
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_USER_ACTIVITY_BY_SO_NBR, ex.Message)
        End Try


        Return ret
    End Function

    ''' <summary>
    ''' Same reader loop as the sales-order loader, filtered by customer number and a date range.
    ''' </summary>
    Private Function GetUserActivityByCustomerNumber(ByVal MyConnection As SqlClient.SqlConnection,
                                                        ByVal CustNbr As String,
                                                        ByVal BeginDate As Date,
                                                        ByVal EndDate As Date,
                                                        ByRef ActivityList As List(Of UserActivity)) As Boolean
        Dim ret As Boolean = False

        ActivityList = New List(Of UserActivity)

        Try
            Using MyCommand As New SqlCommand(STSP_GET_USER_ACTIVITY_BY_CUSTOMER, MyConnection)
                MyCommand.Parameters.Add(AsSqlParameter(CUST_NBR, CustNbr, 12, False))
                ' Dates go in as text laid out by DATE_FORMAT_SHORT, not as typed DateTime values,
                ' so the procedure receives strings for both bounds.
                MyCommand.Parameters.Add(AsSqlParameter(BEGIN_DATE, BeginDate.ToString(DATE_FORMAT_SHORT), 50, False))
                MyCommand.Parameters.Add(AsSqlParameter(END_DATE, EndDate.ToString(DATE_FORMAT_SHORT), 50, False))
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader()
                    While MyReader.Read
                        Dim Activity As New UserActivity

                        Activity.ActivityTime = GetDateValue(MyReader(ACT_TIME), Date.MinValue)
                        Activity.SetActType(GetStringValue(MyReader(ACT_TYPE), Nothing, True))
                        Activity.UserName = GetStringValue(MyReader(USER_NAME), Nothing, True)
                        Activity.StationName = GetStringValue(MyReader(STATION_NAME), Nothing, True)
                        Activity.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        Activity.CustID = GetStringValue(MyReader(CUST_ID), Nothing, True)
                        Activity.Data = GetStringValue(MyReader(ACT_DATA), Nothing, True)
                        ActivityList.Add(Activity)
                    End While
                    ret = True
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_USER_ACTIVITY_BY_CUST, ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Same reader loop, filtered only by the two date bounds, which are sent as DATE_FORMAT_SHORT
    ''' text.
    ''' </summary>
    Private Function GetUserActivityByDateRange(ByVal MyConnection As SqlClient.SqlConnection,
                                                ByVal BeginDate As Date,
                                                ByVal EndDate As Date,
                                                ByRef ActivityList As List(Of UserActivity)) As Boolean
        Dim ret As Boolean = False

        ActivityList = New List(Of UserActivity)

        Try
            Using MyCommand As New SqlCommand(STSP_GET_USER_ACTIVITY_BY_DATE_RANGE, MyConnection)
                MyCommand.Parameters.Add(AsSqlParameter(BEGIN_DATE, BeginDate.ToString(DATE_FORMAT_SHORT), 50, False))
                MyCommand.Parameters.Add(AsSqlParameter(END_DATE, EndDate.ToString(DATE_FORMAT_SHORT), 50, False))
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader()
                    While MyReader.Read
                        Dim Activity As New UserActivity

                        Activity.ActivityTime = GetDateValue(MyReader(ACT_TIME), Date.MinValue)
                        Activity.SetActType(GetStringValue(MyReader(ACT_TYPE), Nothing, True))
                        Activity.UserName = GetStringValue(MyReader(USER_NAME), Nothing, True)
                        Activity.StationName = GetStringValue(MyReader(STATION_NAME), Nothing, True)
                        Activity.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        Activity.CustID = GetStringValue(MyReader(CUST_ID), Nothing, True)
                        Activity.Data = GetStringValue(MyReader(ACT_DATA), Nothing, True)
                        ActivityList.Add(Activity)
                    End While
                    ret = True
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_USER_ACTIVITY_BY_DATE, ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Same reader loop, filtered by a text fragment and a date range.
    ''' </summary>
    Private Function GetUserActivityByDataField(ByVal MyConnection As SqlClient.SqlConnection,
                                                ByVal DataField As String,
                                                ByVal BeginDate As Date,
                                                ByVal EndDate As Date,
                                                ByRef ActivityList As List(Of UserActivity)) As Boolean
        Dim ret As Boolean = False

        ActivityList = New List(Of UserActivity)

        Try
            Using MyCommand As New SqlCommand(STSP_GET_USER_ACTIVITY_BY_DATAFIELD, MyConnection)
                ' Wraps the input in the SQL LIKE wildcard on both sides. Example: DataField "ABC"
                ' is sent as "%ABC%", and an empty DataField becomes "%%".
                MyCommand.Parameters.Add(AsSqlParameter(DATA_FIELD, "%" & DataField & "%", 100, False))
                MyCommand.Parameters.Add(AsSqlParameter(BEGIN_DATE, BeginDate.ToString(DATE_FORMAT_SHORT), 50, False))
                MyCommand.Parameters.Add(AsSqlParameter(END_DATE, EndDate.ToString(DATE_FORMAT_SHORT), 50, False))
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader()
                    While MyReader.Read
                        Dim Activity As New UserActivity

                        Activity.ActivityTime = GetDateValue(MyReader(ACT_TIME), Date.MinValue)
                        Activity.SetActType(GetStringValue(MyReader(ACT_TYPE), Nothing, True))
                        Activity.UserName = GetStringValue(MyReader(USER_NAME), Nothing, True)
                        Activity.StationName = GetStringValue(MyReader(STATION_NAME), Nothing, True)
                        Activity.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        Activity.CustID = GetStringValue(MyReader(CUST_ID), Nothing, True)
                        Activity.Data = GetStringValue(MyReader(ACT_DATA), Nothing, True)
                        ActivityList.Add(Activity)
                    End While
                    ret = True
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_USER_ACTIVITY_BY_DF, ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Unlike the activity loaders, sets ret to True as soon as the reader opens. A failure while
    ''' reading still sets it back to False in the Catch, so the result has the same meaning.
    ''' </summary>
    Private Function GetCartList(ByVal s As SqlConnection, ByRef result As List(Of GalaxyCart)) As Boolean
        Dim ret As Boolean = False

        result = New List(Of GalaxyCart)

        Try
            Using MyCommand As New SqlCommand(STSP_GET_IN_PROCESS_CART_LIST, s)
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                    ret = True
                    While MyReader.Read
                        Dim Cart As New GalaxyCart
                        Cart.CartId = GetStringValue(MyReader(CART_ID), Nothing, True)
                        ' ShipKey and Status are read as integers with 0 as the second argument;
                        ' CartId is a string and CreateDate a date.
                        Cart.ShipKey = GetIntegerValue(MyReader(SHIP_KEY), 0)
                        Cart.Status = GetIntegerValue(MyReader(STATUS), 0)
                        Cart.CreateDate = GetDateValue(MyReader(CREATE_DATE), Date.MinValue)
                        result.Add(Cart)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, EMSG_ERR_GET_IN_PROCESS_CARTS, ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Maps ReportType 1 to 9 onto one of nine pick-report procedures and runs it with the shipping
    ''' priority and report date. Each row becomes a PickOrder carrying a count, an activity date
    ''' and a user name.
    ''' </summary>
    Private Function GetPickReport(ByVal s As SqlConnection,
                                   ByVal ReportType As System.Int32,
                                   ByVal ReportDate As System.DateTime,
                                   ByVal ShippingPriority As Integer,
                                   ByRef result As List(Of PickOrder)) As Boolean
        Dim ret As Boolean = False

        result = New List(Of PickOrder)

        Dim SP As String

        ' Example: ReportType 3 selects STSP_PICK_BY_DTORDERED_REPORT. A value outside 1 to 9
        ' leaves SP unassigned, so the command cannot execute; the Catch then logs the error and
        ' returns False with the list empty.
        Select Case ReportType
            Case 1
                SP = "STSP_PICK_BY_ENTRY_REPORT"
            Case 2
                SP = "STSP_PICK_BY_LAST_EDIT_REPORT"
            Case 3
                SP = "STSP_PICK_BY_DTORDERED_REPORT"
            Case 4
                SP = "STSP_PICK_BY_DTNEEDED_REPORT"
            Case 5
                SP = "STSP_PICK_BY_DTRELEASED_REPORT"
            Case 6
                SP = "STSP_PICK_BY_PROCESSING_REPORT"
            Case 7
                SP = "STSP_PICK_BY_WIP_REPORT"
            Case 8
                SP = "STSP_PICK_BY_RELEASED_REPORT"
            Case 9
                SP = "STSP_PICK_BY_FINISHED_REPORT"

        End Select

        Try
            Using MyCommand As New SqlCommand(SP, s)
                MyCommand.CommandType = CommandType.StoredProcedure
                ' These parameters are typed (Int and DateTime) and added by name, so ReportDate
                ' reaches the procedure with its time portion intact, unlike the string dates in
                ' the activity loaders.
                MyCommand.Parameters.Add("@ShPriority", SqlDbType.Int).Value = ShippingPriority
                MyCommand.Parameters.Add("@ActDate", SqlDbType.DateTime).Value = ReportDate
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                    ret = True
                    While MyReader.Read
                        Dim pickreport As New PickOrder
                        ' Column names here are literal strings, not shared constants, so they
                        ' must match the procedure's result set exactly.
                        pickreport.Count = GetIntegerValue(MyReader("Count"), 0)
                        pickreport.ActivityDate = GetDateValue(MyReader("ActDate"), Date.MinValue)
                        pickreport.UserName = GetStringValue(MyReader("UserName"), Nothing, True)
                        result.Add(pickreport)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ret = False
            ' Logs with an inline format string instead of a message constant; the exception text
            ' fills the placeholder.
            AppLogger.LogMsg(LogLevel.Error, "GetPickReport failed: [{0}]", ex.Message)
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Runs STSP_DAYS_ON_BACKORDER_REPORT for ReportDate, whatever ReportType holds. Maps each row
    ''' into a DaysOnBackorderReport holding the order number, backorder date, day count and status.
    ''' </summary>
    Private Function GetDaysOnBackorderReport(ByVal s As SqlConnection,
                                   ByVal ReportType As System.Int32,
                                   ByVal ReportDate As System.DateTime,
                                   ByRef result As List(Of DaysOnBackorderReport)) As Boolean
        Dim ret As Boolean = False
        result = New List(Of DaysOnBackorderReport)
        Dim SP As String = ""


        SP = "STSP_DAYS_ON_BACKORDER_REPORT"

        Try
            Using MyCommand As New SqlCommand(SP, s)
                MyCommand.CommandType = CommandType.StoredProcedure
                ' Only @ActDate is sent, as a typed DateTime.
                MyCommand.Parameters.Add("@ActDate", SqlDbType.DateTime).Value = ReportDate
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                    ret = True
                    While MyReader.Read
                        Dim DaysOnBackorderReportDetail As New DaysOnBackorderReport
                        ' Uses the shared SO_NBR constant for the order column but literal names
                        ' for the other three.
                        DaysOnBackorderReportDetail.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        DaysOnBackorderReportDetail.BackOrderedDate = GetDateValue(MyReader("BackOrderedDate"), Date.MinValue)
                        DaysOnBackorderReportDetail.DaysOnBackorder = GetIntegerValue(MyReader("DaysOnBackorder"), 0)
                        DaysOnBackorderReportDetail.Status = GetStringValue(MyReader("Status"), Nothing, True)
                        result.Add(DaysOnBackorderReportDetail)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, "GetDaysOnBackorderReport failed: [{0}]", ex.Message)
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' ReportType 1 runs the per-order backorder procedure and 2 the per-item one. Each row yields
    ''' a count and a sales order number.
    ''' </summary>
    Private Function GetBOReport(ByVal s As SqlConnection,
                  ByVal ReportType As System.Int32,
                  ByRef result As List(Of BOReport)) As Boolean
        Dim ret As Boolean = False
        result = New List(Of BOReport)
        Dim SP As String = ""

        ' Any other ReportType leaves SP as the empty string, so ExecuteReader fails and the Catch
        ' logs it; the method then returns False with an empty list.
        Select Case ReportType
            Case 1
                SP = "STSP_GET_BACKORDERS_PER_ORDER"
            Case 2
                SP = "STSP_GET_BACKORDERS_PER_ITEM"

        End Select
        Try
            Using MyCommand As New SqlCommand(SP, s)
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                    ret = True
                    While MyReader.Read
                        Dim BOReportDetail As New BOReport
                        ' Both report types are read through the same Count and SO_NBR columns, so
                        ' both procedures must return those names.
                        BOReportDetail.Count = GetIntegerValue(MyReader("Count"), 0)
                        BOReportDetail.SalesOrder = GetStringValue(MyReader(SO_NBR), Nothing, True)
                        result.Add(BOReportDetail)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ret = False
            AppLogger.LogMsg(LogLevel.Error, "GetBOReport failed: [{0}]", ex.Message)
        End Try
        Return ret

    End Function
#End Region

End Class
