' Serves item unit-of-measure rows, email alert logging and back-order reports. Every public
' method opens its own SqlConnection, validates the token with TryGetStationOnConnection on that
' connection, and only on success runs a helper on the same connection. Each response starts as an
' Unknown error with CantDoCmdMsg and is cleared once the station check passes. It is set to an
' error again if the helper fails. The back-order methods also require the reporting configuration
' check to pass before loading data, and they log the elapsed time through a shared exit label.
Imports System.Data.SqlClient
Imports RenleTro.Logger
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS

Partial Public Class GalaxyTrackCoreIMSService
    Implements ICoreIMSService
#Region "Item Unit Measure"
    Public Function ReadItemUnitMeasuresByItemId(AuthToken As String, ItemId As String) As ItemUnitMeasureListResponse Implements ICoreIMSService.ReadItemUnitMeasuresByItemId
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        ' The response starts in an error state, so any path that never reaches ClearError returns
        ' a failure rather than an empty success.
        Dim umResp As New ItemUnitMeasureListResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Dim upStation As StationMaster = Nothing
        Dim ErrMsg As String = String.Empty

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            ' On failure the error code and message are read from upStation, so
            ' TryGetStationOnConnection must return a populated StationMaster even when it returns
            ' False.
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                umResp.ClearError()
            Else
                umResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not umResp.IsError Then

                ' A SQL failure and an empty result are kept apart. An exception gives SQLError
                ' with the exception text. A query that runs but matches no rows gives NoData. The
                ' helper replaces ItemList, and VB copies the new list back into the property
                ' because it is passed ByRef.
                If Not LoadItemUnitMeasures(Cn, ItemId, umResp.ItemList, ErrMsg) Then
                    umResp.SetError(ErrorCode.SQLError, ErrMsg)
                ElseIf umResp.ItemList.Count = 0 Then
                    umResp.SetError(ErrorCode.NoData, NoDataMsg)
                End If
            End If
        End Using
        Return umResp
    End Function

    ''' <summary>
    ''' Reads every unit-of-measure row for one item into a new list. The result is True once the
    ''' reader opens, even if no rows come back.
    ''' </summary>
    Private Function LoadItemUnitMeasures(Cn As SqlConnection, ItemId As String,
                                               ByRef boList As List(Of ItemUnitMeasure), ByRef errorMessage As String) As Boolean
        Dim rtn = False
        Dim strSQL = "Select * from im_itemumstnd where itemId = @ItemID"
        ' The list is cleared to Nothing before the query. If the command or reader fails before
        ' the list is created, the caller's ItemList ends up Nothing, but the caller only checks
        ' Count on the success path.
        boList = Nothing
        Try
            Using Cmd As New SqlCommand(strSQL, Cn)
                Cmd.Parameters.Add(AsSqlParameter("@ItemID", ItemId, 50, True))
                Using umRdr = Cmd.ExecuteReader
                    ' Success is set as soon as the reader opens. Zero rows therefore yields True
                    ' with an empty list, which the caller turns into NoData.
                    rtn = True
                    boList = New List(Of ItemUnitMeasure)
                    While umRdr.Read
                        Dim umData As New ItemUnitMeasure
                        umData.umKey = GetLongValue(umRdr("idItemUnitMeasureType"), -1L)
                        umData.ItemID = GetStringValue(umRdr("ItemID"), "", True)
                        umData.UnitOfMeasure = GetStringValue(umRdr("UnitOfMeasure"), "", True)
                        umData.conversionFactor = GetIntegerValue(umRdr("QtyCompare"), -1)
                        umData.Barcode = GetStringValue(umRdr("Barcode"), "", True)
                        boList.Add(umData)
                    End While
                End Using
            End Using
        Catch ex as Exception
            ' If reading fails part-way, boList keeps the rows added so far, but the False result
            ' makes the caller report SQLError.
            rtn = False
            errorMessage = ex.Message
        End Try
        Return rtn
    End Function

    Public Function UpdateItemUnitMeasure(AuthToken As String, ItemUM As ItemUnitMeasure) As CoreResponse Implements ICoreIMSService.UpdateItemUnitMeasure
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        Dim umResp As New CoreResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Dim upStation As StationMaster = Nothing
        Dim ErrMsg As String = String.Empty

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                umResp.ClearError()
            Else
                umResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not umResp.IsError Then
                ' Only the update result decides the outcome; the updated row is not read back.
                If Not UpdateItemUnitMeasureRow(Cn, ItemUM, ErrMsg) Then umResp.SetError(ErrorCode.SQLError, ErrMsg)
            End If
        End Using

        Return umResp
    End Function

    ''' <summary>
    ''' Overwrites every column of one unit-of-measure row, matched by umKey
    ''' (idItemUnitMeasureType). Success means exactly one row changed.
    ''' </summary>
    Private Shared Function UpdateItemUnitMeasureRow(Cn As SqlConnection, Itemum As ItemUnitMeasure, ByRef errorMessage As String) As Boolean
        Dim rtn As Boolean
        Dim strSQL = "Update im_itemumstnd set ItemID=@ItemID, UnitOfMeasure=@UnitOfMeasure, 
QtyCompare=@QtyCompare, Barcode=@Barcode where idItemUnitMeasureType=@idItemUnitMeasureType"

        Try
            Using Cmd As New SqlCommand(strSQL, Cn)
                Cmd.Parameters.Add(AsSqlParameter("@ItemID", Itemum.ItemID, 50, False))
                Cmd.Parameters.Add(AsSqlParameter("@UnitOfMeasure", Itemum.UnitOfMeasure, 50, False))
                Cmd.Parameters.Add(AsSqlParameter("@QtyCompare", Itemum.conversionFactor))
                Cmd.Parameters.Add(AsSqlParameter("@Barcode", Itemum.Barcode, 50, False))
                Cmd.Parameters.Add(AsSqlParameter("@idItemUnitMeasureType", Itemum.umKey))
                ' Exactly one affected row counts as success. If the key matches no row, the
                ' result is False without an exception, so errorMessage keeps whatever value the
                ' caller passed in.
                rtn = Cmd.ExecuteNonQuery = 1
            End Using
        Catch ex as Exception
            rtn = False
            errorMessage = ex.Message
        End Try

        Return rtn

    End Function
    Public Function DeleteItemUnitMeasure(AuthToken As String, umKey As Long) As CoreResponse Implements ICoreIMSService.DeleteItemUnitMeasure
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        Dim umResp As New CoreResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Dim upStation As StationMaster = Nothing
        Dim ErrMsg As String = String.Empty

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                umResp.ClearError()
            Else
                umResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not umResp.IsError Then
                ' The helper writes any SQL error straight into umResp and its Boolean result is
                ' not checked. Deleting a key that matches no row therefore still returns a
                ' cleared response.
                DeleteItemUnitMeasureRow(Cn, umKey, umResp)
            End If
        End Using

        Return umResp
    End Function
    ''' <summary>
    ''' Deletes by key and reports exceptions by setting the error on the passed response and
    ''' logging the full exception text. It returns True when at least one row was removed.
    ''' </summary>
    Private Shared Function DeleteItemUnitMeasureRow(Cn As SqlConnection, umKey As Long, ByRef umRes As CoreMessage) As Boolean
        Dim rtn As Boolean
        Dim strSQL = "Delete from im_itemumstnd where idItemUnitMeasureType=@idItemUnitMeasureType"
        Try
            Using cmd As New SqlCommand(strSQL, Cn)
                cmd.Parameters.Add(AsSqlParameter("@idItemUnitMeasureType", umKey))
                ' Any positive count is success, unlike the update helper, which demands exactly
                ' one row.
                rtn = cmd.ExecuteNonQuery > 0
            End Using
        Catch ex As Exception
            rtn = False
            AppLogger.LogMsg(LogLevel.Error, $"Error deleting itemUM row:  {ex}")
            umRes.SetError(ErrorCode.SQLError, ex.Message)
        End Try

        Return rtn
    End Function
#End Region
#Region "Email Alert"
    Public Function SendEmailAlert(AuthToken As String, AlertObs As EmailAlertObservation) As CoreResponse Implements ICoreIMSService.SendEmailAlert
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        Dim upStation As StationMaster = Nothing
        Dim ErrMsg As String = String.Empty
        Dim coreResp As New CoreResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                coreResp.ClearError()
            Else
                coreResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not coreResp.IsError Then
                ' The alert is recorded through the shared service using the same connection the
                ' token check used.
                If GalaxyTrackCoreService.LogEmailAlert(Cn, AlertObs) Then
                    coreResp.ClearError()
                Else
                    coreResp.SetError(ErrorCode.SQLError, ErrMsg)
                End If
            End If
        End Using

        Return coreResp
    End Function
#End Region

#Region "Back Order Items Report"
    Public Function GetBackOrdersByItemId(AuthToken As String, ItemId As String) As BackOrderItemListResponse Implements ICoreIMSService.GetBackOrdersByItemId
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        Dim upStation As StationMaster = Nothing
        Dim boListResp As New BackOrderItemListResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                boListResp.ClearError()
            Else
                boListResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not boListResp.IsError Then
                ' The report configuration check must pass before any back-order data is read.
                ' Otherwise the call ends with SQLError and a fixed message.
                If Not GalaxyTrackCoreReporting.IsProcedureScalarZero(Cn) Then
                    boListResp.SetError(ErrorCode.SQLError, $"Error loading report configuration data")
                    ' Jumping to DoneRun leaves the Using block, so the connection is disposed
                    ' before the timing log is written.
                    GoTo DoneRun
                End If

                If Not LoadBackOrderItems(Cn, ItemId, boListResp.ItemList) Then
                    boListResp.SetError(ErrorCode.SQLError, $"Error reading Back Order data.")
                    GoTo DoneRun
                End If
                boListResp.ClearError()
            Else
                GoTo DoneRun

            End If
        End Using
' Every path, including a failed token check, ends here, so the elapsed time is always logged
' before returning.
DoneRun:
        sw.Stop()
        AppLogger.LogMsg(LogLevel.Trace, "{0} took {1} ms to complete", ClientAddress, sw.ElapsedMilliseconds.ToString)
        Return boListResp
    End Function

    ''' <summary>
    ''' Loads the back-order rows whose memo column equals the given item id, sorted by customer
    ''' name. Failures are logged rather than returned as text.
    ''' </summary>
    Private Function LoadBackOrderItems(Cn As SqlConnection, ItemId As String, ByRef retList As List(Of BackOrderItem)) As Boolean
        Dim rtn As Boolean = False
        Dim SQL = "Select * from aView_backOrder where  memo =  @ItemID order by custName"
        ' The list is created before the Try. A failed query therefore leaves an empty list, or
        ' the rows read before the failure, rather than Nothing.
        retList = New List(Of BackOrderItem)
        Try
            Using Cmd As New SqlCommand(SQL, Cn)
                ' This parameter uses length 30, while the unit-of-measure queries use 50 for
                ' their item id.
                Cmd.Parameters.Add(AsSqlParameter("@ItemID", ItemId, 30, False))
                Using Rdr = Cmd.ExecuteReader
                    While Rdr.Read
                        Dim bo As New BackOrderItem
                        bo.SOKey = GetIntegerValue(Rdr("searchkey"), 0)
                        bo.Status = GetIntegerValue(Rdr("status"), 0)
                        bo.CustName = GetStringValue(Rdr("custname"), Nothing, True)
                        bo.BackOrderedDate = GetDateValue(Rdr("backOrderedDate"), Date.MinValue)
                        bo.CustID = GetStringValue(Rdr("custid"), Nothing, True)
                        bo.CustPONo = GetStringValue(Rdr("custponbr"), Nothing, True)
                        bo.TranNo = GetStringValue(Rdr("trannbr"), Nothing, True)
                        bo.TranDate = GetDateValue(Rdr("trandate"), Date.MinValue)
                        bo.ItemID = GetStringValue(Rdr("ItemID"), Nothing, True)
                        bo.QtyOrdered = GetDoubleValue(Rdr("qtyOrdered"), 0)
                        bo.QtyPicked = GetDoubleValue(Rdr("QtyPicked"), 0)
                        bo.QtyPacked = GetDoubleValue(Rdr("qtyPacked"), 0)
                        bo.QtyShipped = GetDoubleValue(Rdr("QtyShipped"), 0)
                        bo.QtyBO = GetDoubleValue(Rdr("QtyBO"), 0)
                        bo.DaysOnBO = GetIntegerValue(Rdr("DaysOnBO"), 0)
                        bo.Custom = GetStringValue(Rdr("custom"), Nothing, True)
                        bo.PONumber = GetStringValue(Rdr("ponbr"), Nothing, True)
                        bo.ETA = GetStringValue(Rdr("Eta"), Nothing, True)
                        bo.Vendor = GetStringValue(Rdr("Vendor"), Nothing, True)
                        ' POQtyOrd is read as a string, whereas the other quantity columns are
                        ' read as doubles.
                        bo.POQtyOrd = GetStringValue(Rdr("PoQtyOrd"), Nothing, True)
                        bo.InventoryQtyOnHand = GetDoubleValue(Rdr("invQtyOnHand"), 0)
                        bo.InventoryQtyAvailable = GetDoubleValue(Rdr("invQtyAvail"), 0)
                        retList.Add(bo)
                    End While
                    ' True is set only after the last row is read, so an exception during reading
                    ' returns False.
                    rtn = True
                End Using
            End Using
        Catch ex As Exception
            rtn = False
            ' Only the exception message is logged here, while the delete helper logs the whole
            ' exception.
            AppLogger.LogMsg(LogLevel.Error, $"Query Error: {ex.Message}")
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Follows the same flow as GetBackOrdersByItemId, including the configuration gate and timing
    ''' log, but loads all current back orders through LoadBackOrders without an item filter.
    ''' </summary>
    Public Function GetCurrentBackOrderItems(AuthToken As String) As BackOrderItemListResponse Implements ICoreIMSService.GetCurrentBackOrderItems
        Dim sw = Stopwatch.StartNew
        Dim ClientAddress = GalaxyTrackCoreService.GetClientAddress()
        Dim upStation As StationMaster = Nothing
        Dim boListResp As New BackOrderItemListResponse(ErrorCode.Unknown, CantDoCmdMsg)

        Using Cn = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString)
            If GalaxyTrackCoreService.TryGetStationOnConnection(Cn, AuthToken, upStation) Then
                boListResp.ClearError()
            Else
                boListResp.SetError(upStation.ErrCode, upStation.ErrMsg)
            End If

            If Not boListResp.IsError Then
                If Not GalaxyTrackCoreReporting.IsProcedureScalarZero(Cn) Then
                    boListResp.SetError(ErrorCode.SQLError, $"Error loading report configuration data")
                    GoTo DoneRun
                End If

                If Not LoadBackOrders(Cn, boListResp.ItemList) Then
                    boListResp.SetError(ErrorCode.SQLError, $"Error reading Back Order data.")
                    GoTo DoneRun
                End If
                boListResp.ClearError()
            Else
                GoTo DoneRun

            End If
        End Using
DoneRun:
        sw.Stop()
        ' Logs the same trace message as GetBackOrdersByItemId, built with string interpolation
        ' instead of a format string.
        AppLogger.LogMsg(LogLevel.Trace, $"{ClientAddress} took {sw.ElapsedMilliseconds} ms to complete")
        Return boListResp
    End Function
#End Region
End Class
