' Reads back-order rows, moves a sales order to the pick state, forwards user activity and commits
' transactions for the IMS service. LoadBackOrders turns each row of a query on a caller-supplied
' connection into a BackOrderItem. SetBackOrdertoPickState opens its own connection and checks the
' auth token on it. Only if that check passes does it call UpdateOrderStatus on the same
' connection, then it logs the outcome and elapsed time. CommitTransaction reports its outcome
' both through its Boolean return and through the CoreMessage passed in.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.GalaxyTrack.FenvoVia.Core.IMS
Imports RenleTro.Logger
Partial Public Class GalaxyTrackCoreIMSService
    Implements ICoreIMSService

    ''' <summary>
    ''' Fills result with one BackOrderItem per row of the back-order query and returns True only if
    ''' every row was read. result is replaced with a new list before the query runs, so on failure it
    ''' holds whatever rows were read before the exception, never the caller's earlier list. The
    ''' connection must already be open for ExecuteReader to run.
    ''' </summary>
    Friend Shared Function LoadBackOrders(ByVal conn As SqlConnection, ByRef result As List(Of BackOrderItem)) As Boolean
        ' u becomes True only after the reader loop finishes, so a failure on any row leaves it
        ' False.
        Dim u As Boolean = False

        result = New List(Of BackOrderItem)

        Try
            Using ShipmentListCmd As SqlCommand = New SqlCommand(Global.Resources.StringTable.GetString(23550), conn)
                Using r As SqlDataReader = ShipmentListCmd.ExecuteReader()
                    While r.Read()
                        Dim itm As BackOrderItem = New BackOrderItem()
                        ' Each column is looked up by a resource-string name and converted by a
                        ' SqlConnectionManager getter. The second argument is 0 for integers, 0.0
                        ' for doubles, Date.MinValue for dates and Nothing for strings.
                        itm.SOKey = SqlConnectionManager.GetIntegerValue(r(Global.Resources.StringTable.GetString(22910)), 0)
                        itm.Status = SqlConnectionManager.GetIntegerValue(r(Global.Resources.StringTable.GetString(22924)), 0)

                        itm.CustName = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(22940)), Nothing, True)
                        itm.BackOrderedDate = SqlConnectionManager.GetDateValue(r(Global.Resources.StringTable.GetString(22960)), Date.MinValue)
                        itm.CustID = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(22994)), Nothing, True)
                        itm.CustPONo = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(23010)), Nothing, True)
                        itm.TranNo = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(23030)), Nothing, True)
                        itm.TranDate = SqlConnectionManager.GetDateValue(r(Global.Resources.StringTable.GetString(23046)), Date.MinValue)

                        itm.ItemID = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(2726)), Nothing, True)
                        itm.QtyOrdered = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23066)), 0.0)
                        itm.QtyPicked = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23090)), 0.0)
                        itm.QtyPacked = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23112)), 0.0)
                        itm.QtyShipped = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23134)), 0.0)
                        itm.QtyBO = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23158)), 0.0)
                        itm.DaysOnBO = SqlConnectionManager.GetIntegerValue(r(Global.Resources.StringTable.GetString(23172)), 0)
                        itm.Custom = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(23192)), Nothing, True)

                        itm.PONumber = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(7710)), Nothing, True)
                        ' ETA and POQtyOrd are read as strings, while the other quantities on the
                        ' item are read as doubles.
                        itm.ETA = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(23208)), Nothing, True)
                        itm.Vendor = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(7730)), Nothing, True)
                        itm.POQtyOrd = SqlConnectionManager.GetStringValue(r(Global.Resources.StringTable.GetString(23218)), Nothing, True)

                        itm.InventoryQtyOnHand = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23238)), 0.0)
                        itm.InventoryQtyAvailable = SqlConnectionManager.GetDoubleValue(r(Global.Resources.StringTable.GetString(23260)), 0.0)

                        ' Items are appended in reader order, so result keeps the row order the
                        ' query returns.
                        result.Add(itm)
                    End While
                End Using
            End Using

            u = True
        Catch ex As Exception
            u = False
            ' The exception is logged at ERR with only its message; the caller sees just the False
            ' return and the partially filled list.
            AppLogger.LogMsg(LogLevel.ERR, Global.Resources.StringTable.GetString(24108), ex.Message)
        End Try

        Return u
    End Function

    Public Function SetBackOrdertoPickState(ByVal AuthToken As String, ByVal SOKey As Integer) As CoreResponse Implements ICoreIMSService.SetBackOrdertoPickState
        Dim sw = Stopwatch.StartNew()
        Dim ClientAddress As String = GalaxyTrackCoreService.GetClientAddress()
        Dim Station As StationMaster = Nothing
        ' result starts as ERR_UNKNOWN, but both branches below overwrite it, so that code
        ' survives only if the lookup itself throws.
        Dim result As CoreResponse = New CoreResponse(ErrorCode.ERR_UNKNOWN, Global.Resources.StringTable.GetString(1864))
        Using cn As SqlConnection = New SqlConnection(GlobalFunctions.GetGalaxyTrackConnectionString())
            ' The station lookup runs on cn. On failure, the error code and message are copied
            ' from the Station the lookup returns.
            If (GalaxyTrackCoreService.TryGetStationOnConnection(cn, AuthToken, Station)) Then
                result.ClearError()
            Else
                result.SetError(Station.ErrCode, Station.ErrMsg)
            End If

            ' The status change is attempted only after the token check passed, and it reuses the
            ' same connection.
            If (Not result.IsError) Then
                If (UpdateOrderStatus(cn, SOKey, SalesOrderStatus.ORDER_PICK)) Then
                    result.ClearError()
                Else
                    ' A failed update is reported as ERR_SHIPPER with the SOKey formatted into the
                    ' message; the underlying exception, if any, was already logged by
                    ' UpdateOrderStatus.
                    result.SetError(ErrorCode.ERR_SHIPPER, String.Format(Global.Resources.StringTable.GetString(24244), SOKey))
                End If
            End If
        End Using

        ' The timing covers the connection, the token check and the update. It is logged at DEV
        ' level with the key, error code, message and client address.
        sw.Stop()
        AppLogger.LogMsg(LogLevel.DEV, String.Format(Global.Resources.StringTable.GetString(24336), SOKey, result.ErrCode, result.ErrMsg, ClientAddress, sw.ElapsedMilliseconds))
        Return result
    End Function

    ''' <summary>
    ''' Runs one resource-held statement with three parameters: the order key, the new status as an
    ''' integer and the current time. It returns True only when exactly one row changed.
    ''' </summary>
    Private Function UpdateOrderStatus(ByVal cn As SqlConnection, ByVal SOKey As Integer, ByVal nStatus As SalesOrderStatus) As Boolean
        Dim nRet As Boolean = False

        Try
            Using cmd As SqlCommand = cn.CreateCommand()
                cmd.Parameters.Clear()

                cmd.CommandText = Global.Resources.StringTable.GetString(24526)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(Global.Resources.StringTable.GetString(24736), SOKey))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(Global.Resources.StringTable.GetString(24752), CInt(nStatus)))
                ' Date.Now gives local server time, not UTC.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(Global.Resources.StringTable.GetString(24770), Date.Now, False))

                ' Success needs a row count of exactly 1. A key that matches no row (0) or a
                ' statement that touches several rows (for example 2) both return False.
                nRet = (cmd.ExecuteNonQuery() = 1)
            End Using
        Catch ex As Exception
            nRet = False
            ' Failures here are logged at WARN and swallowed, so the caller decides how to report
            ' them.
            AppLogger.LogMsg(LogLevel.WARN, String.Format(Global.Resources.StringTable.GetString(24806), SOKey, ex.Message))
        End Try

        Return nRet
    End Function
    Public Function LogActivity(ByVal AuthToken As String, ByVal Act As UserActivity) As CoreResponse Implements ICoreIMSService.LogActivity
        ' All validation and the response come from ApplyUserActivity; this method adds nothing of
        ' its own.
        Return GalaxyTrackCoreService.ApplyUserActivity(AuthToken, Act)
    End Function

    ''' <summary>
    ''' Commits trn and records the outcome in result; it returns True exactly when Commit did not
    ''' throw.
    ''' </summary>
    Private Shared Function CommitTransaction(ByVal trn As SqlTransaction, ByVal result As CoreMessage) As Boolean
        Try
            trn.Commit()
            result.ClearError()
        Catch ex As Exception
            result.SetError(ErrorCode.ERR_SHIPPER, Global.Resources.StringTable.GetString(24986))
            AppLogger.LogMsg(LogLevel.ERR, Global.Resources.StringTable.GetString(25078), ex.Message)
            Try
                ' A rollback is tried only after a failed commit. A rollback failure is just
                ' logged, and result keeps the ERR_SHIPPER error either way.
                trn.Rollback()
            Catch exTrn As Exception
                AppLogger.LogMsg(LogLevel.ERR, Global.Resources.StringTable.GetString(25178), exTrn.Message)
            End Try
        End Try

        Return Not result.IsError
    End Function
End Class
