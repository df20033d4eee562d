' Reads Sage sales order headers, each with a bill-to and a ship-to address, from SQL Server into
' SageSalesOrder objects. LoadAllSalesOrders runs an unparameterised resource query, and
' GetSalesOrderHeadersByShipPriority filters its result in memory. GetSageSalesOrders runs a
' second resource query for one change-processing batch and maps columns exactly the same way.
' Every function takes an open connection from the caller and fills a ByRef list. Each reports
' success as a Boolean and logs exceptions instead of rethrowing them.
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports RenleTro.Logger
Imports RenleTro.Data.SqlConnectionManager
Imports RenleTro.Validation

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region "SageSalesOrders"

    ''' <summary>
    ''' Reads every row from the GetSageSalesOrders query into salesOrders. Returns True only when all rows
    ''' were read. On any exception it logs and returns False, and salesOrders keeps whatever orders were
    ''' added before the failure, so callers must check the result before using the list.
    ''' </summary>
    Private Shared Function LoadAllSalesOrders(conn As SqlConnection, ByRef salesOrders As List(Of SageSalesOrder)) As Boolean
        ' Assigning to the function name sets the result early, so any path that leaves without
        ' reaching the success line reports failure.
        LoadAllSalesOrders = False
        ' salesOrders is replaced before the Try so that callers never get Nothing, even when creating the
        ' command fails.
        salesOrders = New List(Of SageSalesOrder)

        Try
            ' The caller owns conn, which must already be open because ExecuteReader throws on a
            ' closed connection. Only the command and reader are disposed here.
            Using sqlcmd As SqlCommand = conn.CreateCommand
                ' The SQL text comes from the project resources and takes no parameters, so the
                ' rows returned are whatever that query selects.
                sqlcmd.CommandText = My.Resources.GetSageSalesOrders
                Using nr = sqlcmd.ExecuteReader
                    While nr.Read
                        Dim salesOrder As New SageSalesOrder
                        ' Integer columns get 0 as the second argument, dates get
                        ' DateTime.MinValue and strings get Nothing, and each column is fetched by
                        ' name from the current row.
                        salesOrder.SOKey = GetIntegerValue(nr("SOKey"), 0)
                        salesOrder.TranDate = GetDateValue(nr("TranDate"), DateTime.MinValue)
                        salesOrder.TranNo = GetStringValue(nr("TranNo"), Nothing, True)
                        salesOrder.TranCmnt = GetStringValue(nr("TranCmnt"), Nothing, True)
                        salesOrder.dfltShipPriority = GetIntegerValue(nr("dfltShipPriority"), 0)
                        salesOrder.dfltShipToAddrKey = GetIntegerValue(nr("dfltShipToAddrKey"), 0)
                        salesOrder.dfltShipDate = GetDateValue(nr("dfltShipDate"), DateTime.MinValue)
                        salesOrder.ShipMethodId = GetStringValue(nr("ShipMethodId"), Nothing, True)
                        salesOrder.UpdateCounter = GetIntegerValue(nr("UpdateCounter"), 0)
                        salesOrder.UpdateDate = GetDateValue(nr("UpdateDate"), DateTime.MinValue)
                        salesOrder.UpdateUserID = GetStringValue(nr("UpdateUserID"), Nothing, True)
                        salesOrder.CustKey = GetIntegerValue(nr("CustKey"), 0)
                        salesOrder.CustName = GetStringValue(nr("CustName"), Nothing, True)
                        salesOrder.CustID = GetStringValue(nr("CustID"), Nothing, True)
                        salesOrder.CustPONo = GetStringValue(nr("CustPONo"), Nothing, True)
                        ' UserFld4 is filled from the OrderMethod column, so the property and
                        ' column names differ. It is the only string here given "" rather than
                        ' Nothing as its second argument.
                        salesOrder.UserFld4 = GetStringValue(nr("OrderMethod"), "", True)
                        salesOrder.TotalLines = GetIntegerValue(nr("TotalLines"), 0)
                        ' TotalQty is read with GetDoubleValue while TotalLines is read as an
                        ' integer, so quantities may be fractional but line counts are not.
                        salesOrder.TotalQty = GetDoubleValue(nr("TotalQty"), 0)

                        ' A new SageAddress is made for every row, so no two orders share an
                        ' address object. BT-prefixed columns fill the bill-to side.
                        salesOrder.BillToAddress = New SageAddress
                        With salesOrder.BillToAddress
                            .AddrName = GetStringValue(nr("BTAddrName"), Nothing, True)
                            .AddrLine1 = GetStringValue(nr("BTLine1"), Nothing, True)
                            .AddrLine2 = GetStringValue(nr("BTLine2"), Nothing, True)
                            .AddrLine3 = GetStringValue(nr("BTLine3"), Nothing, True)
                            .AddrLine4 = GetStringValue(nr("BTLine4"), Nothing, True)
                            .AddrLine5 = GetStringValue(nr("BTLine5"), Nothing, True)
                            .City = GetStringValue(nr("BTCity"), Nothing, True)
                            .StateID = GetStringValue(nr("BTState"), Nothing, True)
                            .PostalCode = GetStringValue(nr("BTZipCode"), Nothing, True)
                            .CountryID = GetStringValue(nr("BTCountry"), Nothing, True)
                            .IsResidential = GetBooleanValue(nr("BTIsResidential"), False)
                        End With

                        ' ST-prefixed columns fill the ship-to side with the same eleven fields as
                        ' the bill-to block. A column added to one block usually needs adding to
                        ' the other.
                        salesOrder.ShipToAddress = New SageAddress
                        With salesOrder.ShipToAddress
                            .AddrName = GetStringValue(nr("STAddrName"), Nothing, True)
                            .AddrLine1 = GetStringValue(nr("STLine1"), Nothing, True)
                            .AddrLine2 = GetStringValue(nr("STLine2"), Nothing, True)
                            .AddrLine3 = GetStringValue(nr("STLine3"), Nothing, True)
                            .AddrLine4 = GetStringValue(nr("STLine4"), Nothing, True)
                            .AddrLine5 = GetStringValue(nr("STLine5"), Nothing, True)
                            .City = GetStringValue(nr("STCity"), Nothing, True)
                            .StateID = GetStringValue(nr("STState"), Nothing, True)
                            .PostalCode = GetStringValue(nr("STZipCode"), Nothing, True)
                            .CountryID = GetStringValue(nr("STCountry"), Nothing, True)
                            .IsResidential = GetBooleanValue(nr("STIsResidential"), False)
                        End With

                        ' The order is added only after all its columns are read. If a column read
                        ' throws partway through a row, that row is lost, but earlier rows stay in
                        ' the list.
                        salesOrders.Add(salesOrder)
                    End While
                End Using
            End Using

            ' This line is reached only after the reader is exhausted and both Using blocks have
            ' disposed the reader and command.
            LoadAllSalesOrders = True
        Catch ex As Exception
            LoadAllSalesOrders = False
            ' The exception is not rethrown. It is logged with a generic message constant, and the
            ' caller sees only the False result.
            AppLogger.LogMsg(LogLevel.Errors, Constants.MsgUnknownErrorOccurred, ex)
        End Try
    End Function

    ''' <summary>
    ''' The headers of LoadAllSalesOrders whose default ship priority is the one given.
    ''' </summary>
    Private Shared Function GetSalesOrderHeadersByShipPriority(conn As SqlConnection, Priority As Integer, ByRef salesOrders As List(Of SageSalesOrder)) As Boolean
        ' Every order is loaded before filtering, so the full query runs whatever priority is
        ' asked for. On failure the list is left exactly as LoadAllSalesOrders left it, possibly
        ' partial and unfiltered.
        If Not LoadAllSalesOrders(conn, salesOrders) Then Return False
        ' RemoveAll keeps the remaining orders in query order. For example, with priorities 1, 3,
        ' 1 and Priority 1, the first and third orders stay and the second is removed.
        salesOrders.RemoveAll(Function(o) o.dfltShipPriority <> Priority)
        ' The result is True even when no order has the requested priority, in which case the list
        ' is empty.
        Return True
    End Function

    ''' <summary>
    ''' Same field mapping as LoadAllSalesOrders, limited to the change-processing batch chgProcId.
    ''' Both SQL resources must return the same column names. A missing column makes the reader's name
    ''' indexer throw, which is caught here and turns the whole load into False.
    ''' </summary>
    Private Shared Function GetSageSalesOrders(conn As SqlConnection, chgProcId As Integer, ByRef salesOrders As List(Of SageSalesOrder)) As Boolean
        ' The default result is False, as in LoadAllSalesOrders, so only a completed read reports
        ' success.
        GetSageSalesOrders = False
        ' salesOrders is always a fresh list, never Nothing, even when the call fails.
        salesOrders = New List(Of SageSalesOrder)

        ' The connection must already be open and stays owned by the caller. Only the command and
        ' reader created here are disposed.
        Try
            Using sqlcmd As SqlCommand = conn.CreateCommand
                ' This resource query differs from GetSageSalesOrders in LoadAllSalesOrders, yet
                ' the mapping below assumes the same column set.
                sqlcmd.CommandText = My.Resources.GetSageSalesOrdersForChangeProcessing
                ' The batch id is bound as @ChgProcID, so the resource query must refer to a
                ' parameter of exactly that name.
                sqlcmd.Parameters.Add(AsSqlParameter("@ChgProcID", chgProcId))
                Using nr = sqlcmd.ExecuteReader
                    While nr.Read
                        Dim salesOrder As New SageSalesOrder
                        ' This mapping duplicates LoadAllSalesOrders field for field, so any
                        ' change to one block should be mirrored in the other.
                        salesOrder.SOKey = GetIntegerValue(nr("SOKey"), 0)
                        salesOrder.TranDate = GetDateValue(nr("TranDate"), DateTime.MinValue)
                        salesOrder.TranNo = GetStringValue(nr("TranNo"), Nothing, True)
                        salesOrder.TranCmnt = GetStringValue(nr("TranCmnt"), Nothing, True)
                        salesOrder.dfltShipPriority = GetIntegerValue(nr("dfltShipPriority"), 0)
                        salesOrder.dfltShipToAddrKey = GetIntegerValue(nr("dfltShipToAddrKey"), 0)
                        salesOrder.dfltShipDate = GetDateValue(nr("dfltShipDate"), DateTime.MinValue)
                        salesOrder.ShipMethodId = GetStringValue(nr("ShipMethodId"), Nothing, True)
                        salesOrder.UpdateCounter = GetIntegerValue(nr("UpdateCounter"), 0)
                        salesOrder.UpdateDate = GetDateValue(nr("UpdateDate"), DateTime.MinValue)
                        salesOrder.UpdateUserID = GetStringValue(nr("UpdateUserID"), Nothing, True)
                        salesOrder.CustKey = GetIntegerValue(nr("CustKey"), 0)
                        salesOrder.CustName = GetStringValue(nr("CustName"), Nothing, True)
                        salesOrder.CustID = GetStringValue(nr("CustID"), Nothing, True)
                        salesOrder.CustPONo = GetStringValue(nr("CustPONo"), Nothing, True)
                        ' As in the full load, OrderMethod feeds UserFld4 with "" as its second
                        ' argument.
                        salesOrder.UserFld4 = GetStringValue(nr("OrderMethod"), "", True)
                        salesOrder.TotalLines = GetIntegerValue(nr("TotalLines"), 0)
                        salesOrder.TotalQty = GetDoubleValue(nr("TotalQty"), 0)

                        ' The bill-to address is built from the BT-prefixed columns, one new
                        ' object per row.
                        salesOrder.BillToAddress = New SageAddress
                        With salesOrder.BillToAddress
                            .AddrName = GetStringValue(nr("BTAddrName"), Nothing, True)
                            .AddrLine1 = GetStringValue(nr("BTLine1"), Nothing, True)
                            .AddrLine2 = GetStringValue(nr("BTLine2"), Nothing, True)
                            .AddrLine3 = GetStringValue(nr("BTLine3"), Nothing, True)
                            .AddrLine4 = GetStringValue(nr("BTLine4"), Nothing, True)
                            .AddrLine5 = GetStringValue(nr("BTLine5"), Nothing, True)
                            .City = GetStringValue(nr("BTCity"), Nothing, True)
                            .StateID = GetStringValue(nr("BTState"), Nothing, True)
                            .PostalCode = GetStringValue(nr("BTZipCode"), Nothing, True)
                            .CountryID = GetStringValue(nr("BTCountry"), Nothing, True)
                            .IsResidential = GetBooleanValue(nr("BTIsResidential"), False)
                        End With

                        ' The ship-to address is built from the ST-prefixed columns, with the same
                        ' fields as the bill-to address.
                        salesOrder.ShipToAddress = New SageAddress
                        With salesOrder.ShipToAddress
                            .AddrName = GetStringValue(nr("STAddrName"), Nothing, True)
                            .AddrLine1 = GetStringValue(nr("STLine1"), Nothing, True)
                            .AddrLine2 = GetStringValue(nr("STLine2"), Nothing, True)
                            .AddrLine3 = GetStringValue(nr("STLine3"), Nothing, True)
                            .AddrLine4 = GetStringValue(nr("STLine4"), Nothing, True)
                            .AddrLine5 = GetStringValue(nr("STLine5"), Nothing, True)
                            .City = GetStringValue(nr("STCity"), Nothing, True)
                            .StateID = GetStringValue(nr("STState"), Nothing, True)
                            .PostalCode = GetStringValue(nr("STZipCode"), Nothing, True)
                            .CountryID = GetStringValue(nr("STCountry"), Nothing, True)
                            .IsResidential = GetBooleanValue(nr("STIsResidential"), False)
                        End With

                        ' Rows are appended in the order the query returns them. No sorting or
                        ' de-duplication by SOKey happens here.
                        salesOrders.Add(salesOrder)
                    End While
                End Using
            End Using

            ' Success is set only after both Using blocks have closed without an exception.
            GetSageSalesOrders = True
        Catch ex As Exception
            ' The function name is reassigned here even though it already defaults to False, so
            ' the failure path stays explicit.
            GetSageSalesOrders = False
            ' As in LoadAllSalesOrders, salesOrders may hold a partial set of orders when this returns
            ' False.
            AppLogger.LogMsg(LogLevel.Errors, Constants.MsgUnknownErrorOccurred, ex)
        End Try
    End Function

#End Region

End Class
