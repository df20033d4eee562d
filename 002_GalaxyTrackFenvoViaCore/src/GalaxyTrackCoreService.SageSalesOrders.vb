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
    ''' Reads every row from the GetSageSalesOrders query into t. Returns True only when all rows
    ''' were read. On any exception it logs and returns False, and t keeps whatever orders were
    ''' added before the failure, so callers must check the result before using the list.
    ''' </summary>
    Private Shared Function LoadAllSalesOrders(s As SqlConnection, ByRef t As List(Of SageSalesOrder)) As Boolean
        LoadAllSalesOrders = False
        ' t is replaced before the Try so that callers never get Nothing, even when creating the
        ' command fails.
        t = New List(Of SageSalesOrder)

        Try
            ' The caller owns s, which must already be open because ExecuteReader throws on a
            ' closed connection. Only the command and reader are disposed here.
            Using sqlcmd As SqlCommand = s.CreateCommand
                sqlcmd.CommandText = My.Resources.GetSageSalesOrders
                Using nr = sqlcmd.ExecuteReader
                    While nr.Read
                        Dim y As New SageSalesOrder
                        y.SOKey = GetIntegerValue(nr("SOKey"), 0)
                        y.TranDate = GetDateValue(nr("TranDate"), DateTime.MinValue)
                        y.TranNo = GetStringValue(nr("TranNo"), Nothing, True)
                        y.TranCmnt = GetStringValue(nr("TranCmnt"), Nothing, True)
                        y.dfltShipPriority = GetIntegerValue(nr("dfltShipPriority"), 0)
                        y.dfltShipToAddrKey = GetIntegerValue(nr("dfltShipToAddrKey"), 0)
                        y.dfltShipDate = GetDateValue(nr("dfltShipDate"), DateTime.MinValue)
                        y.ShipMethodId = GetStringValue(nr("ShipMethodId"), Nothing, True)
                        y.UpdateCounter = GetIntegerValue(nr("UpdateCounter"), 0)
                        y.UpdateDate = GetDateValue(nr("UpdateDate"), DateTime.MinValue)
                        y.UpdateUserID = GetStringValue(nr("UpdateUserID"), Nothing, True)
                        y.CustKey = GetIntegerValue(nr("CustKey"), 0)
                        y.CustName = GetStringValue(nr("CustName"), Nothing, True)
                        y.CustID = GetStringValue(nr("CustID"), Nothing, True)
                        y.CustPONo = GetStringValue(nr("CustPONo"), Nothing, True)
                        ' The OrderMethod column is stored in UserFld4. Its fallback is "" where
                        ' every other text column passes Nothing.
                        y.UserFld4 = GetStringValue(nr("OrderMethod"), "", True)
                        y.TotalLines = GetIntegerValue(nr("TotalLines"), 0)
                        y.TotalQty = GetDoubleValue(nr("TotalQty"), 0)

                        ' A new address object is built for each row, so no two orders share the
                        ' same bill-to or ship-to instance.
                        y.BillToAddress = New SageAddress
                        With y.BillToAddress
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

                        y.ShipToAddress = New SageAddress
                        With y.ShipToAddress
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

                        t.Add(y)
                    End While
                End Using
            End Using

            LoadAllSalesOrders = True
        Catch ex As Exception
            LoadAllSalesOrders = False
            ' The exception is not rethrown, so this log entry is the only record of why the load
            ' failed.
            AppLogger.LogMsg(LogLevel.Errors, Constants.MsgUnknownErrorOccurred, ex)
        End Try
    End Function

    ''' <summary>
    ''' The headers of LoadAllSalesOrders whose default ship priority is the one given.
    ''' </summary>
    Private Shared Function GetSalesOrderHeadersByShipPriority(s As SqlConnection, Priority As Integer, ByRef t As List(Of SageSalesOrder)) As Boolean
        If Not LoadAllSalesOrders(s, t) Then Return False
        t.RemoveAll(Function(o) o.dfltShipPriority <> Priority)
        Return True
    End Function

    ''' <summary>
    ''' Same field mapping as LoadAllSalesOrders, limited to the change-processing batch t. Both SQL
    ''' resources must return the same column names. A missing column makes the reader's name
    ''' indexer throw, which is caught here and turns the whole load into False.
    ''' </summary>
    Private Shared Function GetSageSalesOrders(s As SqlConnection, t As Integer, ByRef u As List(Of SageSalesOrder)) As Boolean
        GetSageSalesOrders = False
        ' u is always a fresh list, never Nothing, even when the call fails.
        u = New List(Of SageSalesOrder)

        Try
            Using sqlcmd As SqlCommand = s.CreateCommand
                sqlcmd.CommandText = My.Resources.GetSageSalesOrdersForChangeProcessing
                ' The batch id is sent as a parameter rather than built into the SQL text.
                sqlcmd.Parameters.Add(AsSqlParameter("@ChgProcID", t))
                Using nr = sqlcmd.ExecuteReader
                    While nr.Read
                        Dim y As New SageSalesOrder
                        y.SOKey = GetIntegerValue(nr("SOKey"), 0)
                        y.TranDate = GetDateValue(nr("TranDate"), DateTime.MinValue)
                        y.TranNo = GetStringValue(nr("TranNo"), Nothing, True)
                        y.TranCmnt = GetStringValue(nr("TranCmnt"), Nothing, True)
                        y.dfltShipPriority = GetIntegerValue(nr("dfltShipPriority"), 0)
                        y.dfltShipToAddrKey = GetIntegerValue(nr("dfltShipToAddrKey"), 0)
                        y.dfltShipDate = GetDateValue(nr("dfltShipDate"), DateTime.MinValue)
                        y.ShipMethodId = GetStringValue(nr("ShipMethodId"), Nothing, True)
                        y.UpdateCounter = GetIntegerValue(nr("UpdateCounter"), 0)
                        y.UpdateDate = GetDateValue(nr("UpdateDate"), DateTime.MinValue)
                        y.UpdateUserID = GetStringValue(nr("UpdateUserID"), Nothing, True)
                        y.CustKey = GetIntegerValue(nr("CustKey"), 0)
                        y.CustName = GetStringValue(nr("CustName"), Nothing, True)
                        y.CustID = GetStringValue(nr("CustID"), Nothing, True)
                        y.CustPONo = GetStringValue(nr("CustPONo"), Nothing, True)
                        ' Keep this mapping and the fallback values in step with
                        ' LoadAllSalesOrders, so orders look the same whichever path loaded them.
                        y.UserFld4 = GetStringValue(nr("OrderMethod"), "", True)
                        y.TotalLines = GetIntegerValue(nr("TotalLines"), 0)
                        y.TotalQty = GetDoubleValue(nr("TotalQty"), 0)

                        y.BillToAddress = New SageAddress
                        With y.BillToAddress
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

                        y.ShipToAddress = New SageAddress
                        With y.ShipToAddress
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

                        u.Add(y)
                    End While
                End Using
            End Using

            GetSageSalesOrders = True
        Catch ex As Exception
            GetSageSalesOrders = False
            ' As in LoadAllSalesOrders, u may hold a partial set of orders when this returns
            ' False.
            AppLogger.LogMsg(LogLevel.Errors, Constants.MsgUnknownErrorOccurred, ex)
        End Try
    End Function

#End Region

End Class
