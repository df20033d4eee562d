' Reads a sales order and its line items from SQL Server into a DBGalaxyOrder, and updates,
' deletes or inserts single line items. Both loaders run a query taken from the resource strings;
' each result row carries the order header columns plus one line item, so the header is built once
' and an item is added for each row. Each write operation comes as a pair: a wrapper that creates
' and disposes a command on the given connection, and a Command variant that works on a command it
' is handed. Every method catches exceptions, logs them and returns False instead of throwing, so
' a closed connection surfaces as a False result.
Imports System.ServiceModel.Description
Imports System.ServiceModel
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GConnect
Imports RenleTro.Utils
Imports RenleTro.Galaxy.Rules
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports System.ServiceProcess
Imports LogicNP.CryptoLicensing
Imports Westwind.Utilities

Partial Public Class GalaxyTrackCoreService
    Implements RenleTro.GalaxyTrack.FenvoVia.Core.ICoreService

#Region "SO Functions"

    ''' <summary>
    ''' Looks up one order by its transaction number. A True result does not mean the order exists:
    ''' when no row matches, dbgo stays Nothing and the function still returns True, so callers must
    ''' test dbgo too. If a read fails partway through, the result is False, but dbgo may already
    ''' hold a partly filled order.
    ''' </summary>
    Private Function LoadGalaxyOrder(
        ByVal conn As SqlClient.SqlConnection,
        ByVal StrTranNo As String,
        ByRef dbgo As DBGalaxyOrder) As Boolean

        LoadGalaxyOrder = False
        ' Cleared first so that a reference the caller passed in ByRef is never handed back when
        ' the query returns no rows.
        dbgo = Nothing ' clear output

        Try
            Using cmd As SqlClient.SqlCommand = conn.CreateCommand
                cmd.CommandText = ResourceLoader.GetResourceString(ResourceKey.SQL_SelectGalaxyOrderByTranNo)
                cmd.Parameters.AddWithValue("@StrTranNo", StrTranNo)
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    Do While dr.Read
                        ' Only the first row fills the header; later rows are taken to repeat the
                        ' same header columns and contribute only their item. For example, an
                        ' order with three lines returns three rows, giving one SalesOrder and
                        ' three entries in ItemList.
                        If dbgo Is Nothing Then
                            ' New instance
                            dbgo = New DBGalaxyOrder
                            ' Populate the SalesOrder
                            With dbgo.SalesOrder
                                .SOKey = SqlConnectionManager.GetIntegerValue(dr("SOKey"), 0)
                                .SOUpdateCounter = SqlConnectionManager.GetIntegerValue(dr("SOUpdateCounter"), 0)
                                .SOUpdateDate = SqlConnectionManager.GetDateValue(dr("SOUpdateDate"), System.DateTime.MinValue)
                                .SOUpdateUserID = SqlConnectionManager.GetStringValue(dr("SOUpdateUserID"), Nothing, True)
                                .BackOrdered = SqlConnectionManager.GetBooleanValue(dr("BackOrdered"), False)
                                .BackOrderedBy = SqlConnectionManager.GetStringValue(dr("BackOrderedBy"), Nothing, True)
                                .BackOrderedDate = SqlConnectionManager.GetDateValue(dr("BackOrderedDate"), System.DateTime.MinValue)
                                ' CType converts any integer to the enum without checking it, so a
                                ' stored value that matches no SalesOrderStatus member still loads
                                ' as that raw number.
                                .Status = CType(SqlConnectionManager.GetIntegerValue(dr("Status"), 0), SalesOrderStatus)
                                .Locked = SqlConnectionManager.GetBooleanValue(dr("Locked"), False)
                                .LockedBy = SqlConnectionManager.GetStringValue(dr("LockedBy"), Nothing, True)
                                ' The stored integer is read as a ShipmentStatus value and
                                ' converted without checking in the same way.
                                .LockedReason = CType(SqlConnectionManager.GetIntegerValue(dr("LockedReason"), 0), ShipmentStatus)
                                .Closed = SqlConnectionManager.GetBooleanValue(dr("Closed"), False)
                                .ClosedDate = SqlConnectionManager.GetDateValue(dr("ClosedDate"), System.DateTime.MinValue)
                                .TranNo = SqlConnectionManager.GetStringValue(dr("TranNo"), Nothing, True)
                                .TranDate = SqlConnectionManager.GetDateValue(dr("TranDate"), System.DateTime.MinValue)
                                .TranCmnt = SqlConnectionManager.GetStringValue(dr("TranCmnt"), Nothing, True)
                                ' ShipPriority is the only header field given a non-zero default,
                                ' 3; the other defaults are 0, DateTime.MinValue, False or
                                ' Nothing.
                                .ShipPriority = SqlConnectionManager.GetIntegerValue(dr("ShipPriority"), 3)
                                .ShipMethodId = SqlConnectionManager.GetStringValue(dr("ShipMethodId"), Nothing, True)
                                .CustKey = SqlConnectionManager.GetIntegerValue(dr("CustKey"), 0)
                                .CustName = SqlConnectionManager.GetStringValue(dr("CustName"), Nothing, True)
                                .CustID = SqlConnectionManager.GetStringValue(dr("CustID"), Nothing, True)
                                .CustPONo = SqlConnectionManager.GetStringValue(dr("CustPONo"), Nothing, True)
                                .ShipToAddrKey = SqlConnectionManager.GetIntegerValue(dr("ShipToAddrKey"), 0)
                                .FetchDate = SqlConnectionManager.GetDateValue(dr("FetchDate"), System.DateTime.MinValue) 'Date last fetch in
                                .UpdateFetchDate = SqlConnectionManager.GetDateValue(dr("UpdateFetchDate"), System.DateTime.MinValue)
                                .GenericPackSlip = SqlConnectionManager.GetBooleanValue(dr("GenericPackSlip"), False)
                            End With
                        End If
                        ' Add a GalaxyItem
                        Dim newGI As New GalaxyItem
                        With newGI
                            ' The item key comes from the SOLineItemKey column. SOKey is read
                            ' again from the same row, so each item carries its order key
                            ' alongside the header copy.
                            .LineItemKey = SqlConnectionManager.GetIntegerValue(dr("SOLineItemKey"), 0)
                            .SOKey = SqlConnectionManager.GetIntegerValue(dr("SOKey"), 0)
                            ' The quantities arrive as Decimal and are stored as Double, so a
                            ' decimal fraction may not keep its exact value once held in the item.
                            .QtyOrdered = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyOrdered"), 0D))
                            .QtyPicked = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyPicked"), 0D))
                            .QtyPacked = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyPacked"), 0D))
                            .QtyShipped = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyShipped"), 0D))
                        End With
                        ' Every row adds exactly one item, the first row included.
                        dbgo.ItemList.Add(newGI)
                    Loop
                End Using
            End Using
            ' Reached after the reader is fully consumed, whether it returned zero rows or many.
            LoadGalaxyOrder = True
        Catch ex As Exception
            LoadGalaxyOrder = False
            ' Failures here are logged at CriticalError with the full exception, while the item
            ' write methods log at ErrorException with only the message text.
            AppLogger.LogMsg(LogLevel.CriticalError, ResourceLoader.GetResourceString(ResourceKey.ERR_Exception), ex)
        End Try

    End Function


    ''' <summary>
    ''' Works the same way as LoadGalaxyOrder but finds the order by its key with a separate
    ''' resource query. As there, no match leaves dbgo as Nothing with a True result.
    ''' </summary>
    Private Function SelectSalesOrderByID(
        ByVal conn As SqlClient.SqlConnection,
        ByVal SOID As String,
        ByRef dbgo As DBGalaxyOrder) As Boolean

        SelectSalesOrderByID = False
        dbgo = Nothing ' clear output

        Try
            Using cmd As SqlClient.SqlCommand = conn.CreateCommand
                cmd.CommandText = ResourceLoader.GetResourceString(ResourceKey.SQL_SelectGalaxyOrder)
                ' AddWithValue takes its parameter type from the String SOID, so any conversion to
                ' the key column's type happens on the server. Text that cannot convert fails at
                ' execution, and the function returns False.
                cmd.Parameters.AddWithValue("@SOKey", SOID)
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    Do While dr.Read
                        If dbgo Is Nothing Then
                            ' New instance
                            dbgo = New DBGalaxyOrder
                            ' Populate the SalesOrder
                            With dbgo.SalesOrder
                                .SOKey = SqlConnectionManager.GetIntegerValue(dr("SOKey"), 0)
                                .SOUpdateCounter = SqlConnectionManager.GetIntegerValue(dr("SOUpdateCounter"), 0)
                                .SOUpdateDate = SqlConnectionManager.GetDateValue(dr("SOUpdateDate"), System.DateTime.MinValue)
                                .SOUpdateUserID = SqlConnectionManager.GetStringValue(dr("SOUpdateUserID"), Nothing, True)
                                .BackOrdered = SqlConnectionManager.GetBooleanValue(dr("BackOrdered"), False)
                                .BackOrderedBy = SqlConnectionManager.GetStringValue(dr("BackOrderedBy"), Nothing, True)
                                .BackOrderedDate = SqlConnectionManager.GetDateValue(dr("BackOrderedDate"), System.DateTime.MinValue)
                                .Status = CType(SqlConnectionManager.GetIntegerValue(dr("Status"), 0), SalesOrderStatus)
                                .Locked = SqlConnectionManager.GetBooleanValue(dr("Locked"), False)
                                .LockedBy = SqlConnectionManager.GetStringValue(dr("LockedBy"), Nothing, True)
                                .LockedReason = CType(SqlConnectionManager.GetIntegerValue(dr("LockedReason"), 0), ShipmentStatus)
                                .Closed = SqlConnectionManager.GetBooleanValue(dr("Closed"), False)
                                .ClosedDate = SqlConnectionManager.GetDateValue(dr("ClosedDate"), System.DateTime.MinValue)
                                .TranNo = SqlConnectionManager.GetStringValue(dr("TranNo"), Nothing, True)
                                .TranDate = SqlConnectionManager.GetDateValue(dr("TranDate"), System.DateTime.MinValue)
                                .TranCmnt = SqlConnectionManager.GetStringValue(dr("TranCmnt"), Nothing, True)
                                .ShipPriority = SqlConnectionManager.GetIntegerValue(dr("ShipPriority"), 3)
                                .ShipMethodId = SqlConnectionManager.GetStringValue(dr("ShipMethodId"), Nothing, True)
                                .CustKey = SqlConnectionManager.GetIntegerValue(dr("CustKey"), 0)
                                .CustName = SqlConnectionManager.GetStringValue(dr("CustName"), Nothing, True)
                                .CustID = SqlConnectionManager.GetStringValue(dr("CustID"), Nothing, True)
                                .CustPONo = SqlConnectionManager.GetStringValue(dr("CustPONo"), Nothing, True)
                                .ShipToAddrKey = SqlConnectionManager.GetIntegerValue(dr("ShipToAddrKey"), 0)
                                .FetchDate = SqlConnectionManager.GetDateValue(dr("FetchDate"), System.DateTime.MinValue) 'Date last fetch in
                                .UpdateFetchDate = SqlConnectionManager.GetDateValue(dr("UpdateFetchDate"), System.DateTime.MinValue)
                                .GenericPackSlip = SqlConnectionManager.GetBooleanValue(dr("GenericPackSlip"), False)
                            End With
                        End If
                        ' Add a GalaxyItem
                        Dim newGI As New GalaxyItem
                        With newGI
                            .LineItemKey = SqlConnectionManager.GetIntegerValue(dr("SOLineItemKey"), 0)
                            .SOKey = SqlConnectionManager.GetIntegerValue(dr("SOKey"), 0)
                            .QtyOrdered = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyOrdered"), 0D))
                            .QtyPicked = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyPicked"), 0D))
                            .QtyPacked = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyPacked"), 0D))
                            .QtyShipped = Convert.ToDouble(SqlConnectionManager.GetDecimalValue(dr("QtyShipped"), 0D))
                        End With
                        dbgo.ItemList.Add(newGI)
                    Loop
                End Using
            End Using
            ' As in LoadGalaxyOrder, success only means the query ran; dbgo must still be checked
            ' for Nothing.
            SelectSalesOrderByID = True
        Catch ex As Exception
            SelectSalesOrderByID = False
            AppLogger.LogMsg(LogLevel.CriticalError, ResourceLoader.GetResourceString(ResourceKey.ERR_Exception), ex)
        End Try

    End Function

    ''' <summary>
    ''' Creates a command for a single update. The Using block disposes it after the Return value
    ''' has been computed.
    ''' </summary>
    Private Function UpdateGalaxyItem(
    ByVal conn As SqlClient.SqlConnection,
    ByVal item As GalaxyItem) As Boolean

        Using cmd As SqlClient.SqlCommand = conn.CreateCommand
            Return UpdateGalaxyItemCommand(cmd, item)
        End Using

    End Function

    ''' <summary>
    ''' Takes a command from the caller so that one command object can run several statements in
    ''' turn. Only the parameters and the command text are replaced; the connection and any other
    ''' settings on the command are kept.
    ''' </summary>
    Private Function UpdateGalaxyItemCommand(
        ByVal cmd As SqlClient.SqlCommand,
        ByVal item As GalaxyItem) As Boolean

        UpdateGalaxyItemCommand = False

        Try
            ' Clear parameter collection
            cmd.Parameters.Clear()
            cmd.CommandText = ResourceLoader.GetResourceString(ResourceKey.SQL_StmtUpdateGalaxySOLineItem)
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOLineItemKey", item.LineItemKey))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOKey", item.SOKey))
            ' AsSqlParameter receives the Double quantities directly, not the Decimal values they
            ' were loaded from.
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyOrdered", item.QtyOrdered))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPicked", item.QtyPicked))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPacked", item.QtyPacked))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyShipped", item.QtyShipped))
            ' Only an effect on exactly one row counts as success. A key that no longer exists (0
            ' rows) or a statement that affects several rows both return False, and neither case
            ' is logged.
            UpdateGalaxyItemCommand = (cmd.ExecuteNonQuery() = 1)
        Catch ex As Exception
            UpdateGalaxyItemCommand = False
            ' Only the item's ToString text and the exception message are logged, not the full
            ' exception.
            AppLogger.LogMsg(LogLevel.ErrorException, ResourceLoader.GetResourceString(ResourceKey.InsertLineitemToGalaxy), item.ToString, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Creates a command for a single delete. The line item is identified by its key alone, without
    ''' the order key.
    ''' </summary>
    Private Function DeleteGalaxyItemByKey(
        ByVal conn As SqlClient.SqlConnection,
        ByVal lineItemKey As Integer) As Boolean

        Using cmd As SqlClient.SqlCommand = conn.CreateCommand
            Return DeleteGalaxyItemByKeyCommand(cmd, lineItemKey)
        End Using

    End Function

    Private Function DeleteGalaxyItemByKeyCommand(
        ByVal cmd As SqlClient.SqlCommand,
        ByVal lineItemKey As Integer) As Boolean

        ' Stays False if Clear or setting the command text throws before the statement runs.
        DeleteGalaxyItemByKeyCommand = False

        Try
            ' Clear parameter collection
            cmd.Parameters.Clear()
            cmd.CommandText = ResourceLoader.GetResourceString(ResourceKey.SQL_StmtDeleteGalaxySOLineItem)
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOLineItemKey", lineItemKey))
            ' A key that is already gone affects 0 rows and returns False without logging. This
            ' means a repeated delete of the same key reports failure, not success.
            DeleteGalaxyItemByKeyCommand = (cmd.ExecuteNonQuery() = 1)
        Catch ex As Exception
            DeleteGalaxyItemByKeyCommand = False
            ' The key is logged as text together with the exception message.
            AppLogger.LogMsg(LogLevel.ErrorException, ResourceLoader.GetResourceString(ResourceKey.DeleteLineitemFromGalaxy), lineItemKey.ToString, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Creates a command for a single insert and disposes it once the result is known.
    ''' </summary>
    Private Function InsertGalaxyItem(
        ByVal conn As SqlClient.SqlConnection,
        ByVal item As GalaxyItem) As Boolean

        Using cmd As SqlClient.SqlCommand = conn.CreateCommand
            Return InsertGalaxyItemCommand(cmd, item)
        End Using

    End Function

    ''' <summary>
    ''' Fills and runs the insert statement on the command it is handed.
    ''' </summary>
    Private Function InsertGalaxyItemCommand(
        ByVal cmd As SqlClient.SqlCommand,
        ByVal item As GalaxyItem) As Boolean

        InsertGalaxyItemCommand = False

        Try
            ' Clear parameter collection
            cmd.Parameters.Clear()
            cmd.CommandText = ResourceLoader.GetResourceString(ResourceKey.SQL_StmtInsertGalaxySOLineItem)
            ' Unlike the update, no @SOKey parameter is added, so item.SOKey is never passed to
            ' the insert statement.
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SOLineItemKey", item.LineItemKey))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyOrdered", item.QtyOrdered))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPicked", item.QtyPicked))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyPacked", item.QtyPacked))
            cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@QtyShipped", item.QtyShipped))
            ' The exactly-one-row rule applies here as well. An insert that affects no row returns
            ' False, while a failure such as a duplicate key raises an exception that is logged
            ' below.
            InsertGalaxyItemCommand = (cmd.ExecuteNonQuery() = 1)
        Catch ex As Exception
            InsertGalaxyItemCommand = False
            AppLogger.LogMsg(LogLevel.ErrorException, ResourceLoader.GetResourceString(ResourceKey.InsertGalaxyItem), item.ToString, ex.Message)
        End Try

    End Function

#End Region

End Class
