' Loads sales orders from the database into memory, pairing each order with its customer. One
' function runs a single joined query on a connection the caller supplies. It maps each result row
' into a record that holds an order object and a customer object, and appends each record to a
' list the caller owns. Failures do not escape as exceptions: they are logged and reported as a
' False result. The function neither opens, closes nor clears the connection or the list it is
' given, so their state before and after the call is the caller's concern.
Imports System.Collections.Generic
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MailKit
Imports RenleTro.Logger
Imports RenleTro.Utils
Imports RenleTro.Data
Imports LogicNP.CryptoLicensing
Imports RenleTro.GalaxyTrack.FenvoVia.Core

Imports System.Data.OleDb
Imports RenleTro.GalaxyTrack.FenvoVia.Core.ImportMsg
Imports Westwind.Utilities
Imports System.Security.Cryptography

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region " Helper Functions "

#Region " Sales Orders "

    ''' <summary>
    ''' Fills sales_orders with every order whose status is above zero and returns True once the
    ''' whole result set has been read. The connection must already be open. Records are appended,
    ''' never replacing existing entries, so calling this twice on the same list holds each order
    ''' twice. If sales_orders is Nothing and at least one row comes back, the Add call throws, the
    ''' exception is logged and the result is False. With zero rows the list is never touched and
    ''' the result is still True.
    ''' </summary>
    Private Function LoadSalesOrders(ByVal sqlConn As SqlConnection, ByVal sales_orders As List(Of SalesOrderRecord)) As Boolean
        ' Starts False so that only a run reaching the end of the Try block reports success; every
        ' early exit through the Catch keeps False.
        Dim res As Boolean = False

        ' Any exception from building the command, executing it or mapping a column is caught
        ' below, including a failure partway through the rows.
        Try
            ' The Using block disposes the command on every exit path, including when a read
            ' throws. The connection itself is left open for the caller.
            Using cmdGetSalesOrders As SqlCommand = sqlConn.CreateCommand()
                ' so.* is listed before c.*, so wherever both tables have a column of the same
                ' name, a lookup by that name finds the order's copy first. The WHERE filter drops
                ' orders with a status of zero or below, and also any with a NULL status, since a
                ' comparison with NULL is never true. The LEFT JOIN keeps an order even when its
                ' CustKey matches no customer row.
                cmdGetSalesOrders.CommandText = "SELECT so.*, c.* FROM tsoSalesOrder so LEFT JOIN tarCustomer c ON c.CustKey = so.CustKey WHERE so.Status > 0"
                ' ExecuteReader throws InvalidOperationException when the connection is not open,
                ' and the Catch turns that into a False result with nothing added.
                Using rdrGetSalesOrders As SqlDataReader = cmdGetSalesOrders.ExecuteReader()

                    ' Each pass maps exactly one row. When Read returns False the rows are
                    ' exhausted; if there were none at all the loop body never runs.
                    While rdrGetSalesOrders.Read()
                        ' A fresh record per row keeps list entries from sharing order or customer
                        ' objects.
                        Dim salesOrderRec As New SalesOrderRecord

                        ' The order object is rebuilt from the row on every pass; no value carries
                        ' over from the previous row.
                        salesOrderRec.SO = New tsoSalesOrder
                        With salesOrderRec.SO
                            ' Every field is read by column name, so the order of columns in the
                            ' result does not matter. A name that is not in the result throws
                            ' IndexOutOfRangeException, which aborts the whole load. A NULL column
                            ' reaches the helper as DBNull.Value, together with a second argument
                            ' chosen per type.
                            .SOKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("SOKey"), 0)
                            ' Date fields all pass Nothing as the second argument, unlike the
                            ' numeric fields, which pass zero of their own type.
                            .AckDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("AckDate"), Nothing)
                            .BillToAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BillToAddrKey"), 0)
                            .BillToCustAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BillToCustAddrKey"), 0)
                            .BlnktRelNo = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BlnktRelNo"), 0)
                            .BlnktSOKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BlnktSOKey"), 0)
                            .ChngOrdDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("ChngOrdDate"), Nothing)
                            .ChngOrdNo = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ChngOrdNo"), 0)
                            ' Every string field in both blocks passes Nothing and True as the
                            ' extra arguments, so all strings are read the same way.
                            .ChngReason = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("ChngReason"), Nothing, True)
                            .ChngUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("ChngUserID"), Nothing, True)
                            .CloseDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("CloseDate"), Nothing)
                            .CntctKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CntctKey"), 0)
                            .CompanyID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CompanyID"), Nothing, True)
                            .ConfirmNo = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("ConfirmNo"), Nothing, True)
                            .CreateDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("CreateDate"), Nothing)
                            .CreateType = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CreateType"), 0)
                            .CreateUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CreateUserID"), Nothing, True)
                            ' Money amounts use the 0D literal so the fallback argument is a
                            ' Decimal and matches the decimal helper.
                            .CreditApprovedAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("CreditApprovedAmt"), 0D)
                            .CreditAuthUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CreditAuthUserID"), Nothing, True)
                            .CrHold = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CrHold"), 0)
                            .CRMOpportunityID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CRMOpportunityID"), Nothing, True)
                            ' CurrExchRate is the only field in this method read through the
                            ' double helper; every other non-integer amount uses the decimal one.
                            .CurrExchRate = SqlConnectionManager.GetDoubleValue(rdrGetSalesOrders("CurrExchRate"), 0.0)
                            .CurrExchSchdKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CurrExchSchdKey"), 0)
                            .CurrID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CurrID"), Nothing, True)
                            .CustClassKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CustClassKey"), 0)
                            ' The order's CustKey is read here, and the same column name is read
                            ' again for the customer below.
                            .CustKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CustKey"), 0)
                            .CustPONo = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CustPONo"), Nothing, True)
                            .CustQuoteKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CustQuoteKey"), 0)
                            .DfltAcctRefKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltAcctRefKey"), 0)
                            .DfltCommPlanKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltCommPlanKey"), 0)
                            .DfltCreatePO = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltCreatePO"), 0)
                            .DfltDeliveryMeth = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltDeliveryMeth"), 0)
                            .DfltFOBKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltFOBKey"), 0)
                            .DfltPromDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("DfltPromDate"), Nothing)
                            .DfltPurchVAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltPurchVAddrKey"), 0)
                            .DfltRequestDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("DfltRequestDate"), Nothing)
                            .DfltShipDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("DfltShipDate"), Nothing)
                            .DfltShipMethKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipMethKey"), 0)
                            .DfltShipPriority = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipPriority"), 0)
                            .DfltShipToAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipToAddrKey"), 0)
                            .DfltShipToCAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipToCAddrKey"), 0)
                            .DfltShipZoneKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipZoneKey"), 0)
                            .DfltVendKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltVendKey"), 0)
                            .DfltWhseKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltWhseKey"), 0)
                            .Expiration = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("Expiration"), Nothing)
                            .FixedCurrExchRate = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("FixedCurrExchRate"), 0)
                            .FreightAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("FreightAmt"), 0D)
                            .FreightMethod = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("FreightMethod"), 0)
                            ' Hold is read here for the order and again under the same name for
                            ' the customer, where it resolves to this same column.
                            .Hold = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("Hold"), 0)
                            .HoldReason = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("HoldReason"), Nothing, True)
                            .ImportLogKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ImportLogKey"), 0)
                            .NextLineNo = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("NextLineNo"), 0)
                            .OpenAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("OpenAmt"), 0D)
                            .OpenAmtHC = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("OpenAmtHC"), 0D)
                            .PmtTermsKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PmtTermsKey"), 0)
                            .PrimarySperKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PrimarySperKey"), 0)
                            .QuoteFormKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("QuoteFormKey"), 0)
                            .RecurSOKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("RecurSOKey"), 0)
                            .RequireSOAck = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("RequireSOAck"), 0)
                            .SalesAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("SalesAmt"), 0D)
                            .SalesAmtHC = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("SalesAmtHC"), 0D)
                            .SalesSourceKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("SalesSourceKey"), 0)
                            .SOAckFormKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("SOAckFormKey"), 0)
                            ' Because of the WHERE filter, every record that reaches the list
                            ' carries a Status above zero here.
                            .Status = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("Status"), 0)
                            .STaxAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("STaxAmt"), 0D)
                            .STaxCalc = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("STaxCalc"), 0)
                            .STaxTranKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("STaxTranKey"), 0)
                            .TradeDiscAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("TradeDiscAmt"), 0D)
                            .TranAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("TranAmt"), 0D)
                            .TranAmtHC = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("TranAmtHC"), 0D)
                            .TranCmnt = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranCmnt"), Nothing, True)
                            .TranDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("TranDate"), Nothing)
                            .TranID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranID"), Nothing, True)
                            .TranNo = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranNo"), Nothing, True)
                            .TranNoChngOrd = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranNoChngOrd"), Nothing, True)
                            .TranNoRel = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranNoRel"), Nothing, True)
                            .TranNoRelChngOrd = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("TranNoRelChngOrd"), Nothing, True)
                            .TranType = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("TranType"), 0)
                            ' UpdateCounter is copied exactly as stored; nothing in this method
                            ' changes or checks it.
                            .UpdateCounter = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("UpdateCounter"), 0)
                            .UpdateDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("UpdateDate"), Nothing)
                            .UpdateUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UpdateUserID"), Nothing, True)
                            .UserFld1 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld1"), Nothing, True)
                            .UserFld2 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld2"), Nothing, True)
                            .UserFld3 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld3"), Nothing, True)
                            ' This is the last order field mapped; any other column in so.* is
                            ' returned by the query but left unread.
                            .UserFld4 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld4"), Nothing, True)
                        End With

                        ' A customer object is created for every row, even when the LEFT JOIN
                        ' found no matching customer. In that case the customer-only columns all
                        ' arrive as DBNull.Value.
                        salesOrderRec.Customer = New tarCustomer
                        With salesOrderRec.Customer
                            ' CustKey exists in both tables, so this lookup resolves to
                            ' so.CustKey, not c.CustKey. For example, an order with CustKey 57 and
                            ' no matching tarCustomer row still gives the customer the order's
                            ' value 57. A nonzero key here therefore does not show that a customer
                            ' row exists; CustName and the other customer-only fields are read
                            ' from DBNull in that case.
                            .CustKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CustKey"), 0)
                            ' From here on, fields that only the customer table supplies come from
                            ' the c.* part of the row.
                            .ABANo = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("ABANo"), Nothing, True)
                            .AllowCustRefund = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("AllowCustRefund"), 0)
                            .AllowWriteOff = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("AllowWriteOff"), 0)
                            .BillingType = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BillingType"), 0)
                            .BillToNationalAcctParent = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("BillToNationalAcctParent"), 0)
                            ' These names also appear in the order block: CompanyID, CreateDate,
                            ' CreateType, CreateUserID, CurrExchSchdKey, CustClassKey,
                            ' DfltShipToAddrKey, Hold, ImportLogKey, SalesSourceKey, Status,
                            ' UpdateCounter, UpdateDate, UpdateUserID and UserFld1 to UserFld4.
                            ' Each one resolves to the first column of that name in this row,
                            ' which is the order's, so the customer gets exactly the same value
                            ' as the order. For example, the
                            ' customer's Status is also always above zero.
                            .CompanyID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CompanyID"), Nothing, True)
                            ' ConsolidatedStatement is a customer-only column, so a row without a
                            ' matching customer sends DBNull.Value to the integer helper here.
                            .ConsolidatedStatement = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ConsolidatedStatement"), 0)
                            .CreateDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("CreateDate"), Nothing)
                            .CreateType = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CreateType"), 0)
                            .CreateUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CreateUserID"), Nothing, True)
                            ' CreditLimit goes through the decimal helper, while CreditLimitUsed
                            ' on the next line goes through the integer helper.
                            .CreditLimit = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("CreditLimit"), 0D)
                            .CreditLimitAgeCat = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CreditLimitAgeCat"), 0)
                            .CreditLimitUsed = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CreditLimitUsed"), 0)
                            .CRMCustID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CRMCustID"), Nothing, True)
                            .CurrExchSchdKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CurrExchSchdKey"), 0)
                            .CustClassKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("CustClassKey"), 0)
                            ' CustID and CustName are read for the customer only; the order block
                            ' never maps them.
                            .CustID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CustID"), Nothing, True)
                            .CustName = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CustName"), Nothing, True)
                            .CustRefNo = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("CustRefNo"), Nothing, True)
                            .DateEstab = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("DateEstab"), Nothing)
                            .DfltBillToAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltBillToAddrKey"), 0)
                            .DfltItemKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltItemKey"), 0)
                            .DfltMaxUpCharge = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("DfltMaxUpCharge"), 0D)
                            .DfltMaxUpChargeType = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltMaxUpChargeType"), 0)
                            .DfltSalesAcctKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltSalesAcctKey"), 0)
                            .DfltSalesReturnAcctKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltSalesReturnAcctKey"), 0)
                            .DfltShipToAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("DfltShipToAddrKey"), 0)
                            .FinChgFlatAmt = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("FinChgFlatAmt"), 0D)
                            ' FinChgPct is read as a decimal, as are RetntPct and TradeDiscPct
                            ' further down.
                            .FinChgPct = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("FinChgPct"), 0D)
                            .Hold = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("Hold"), 0)
                            .ImportLogKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ImportLogKey"), 0)
                            .NationalAcctLevelKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("NationalAcctLevelKey"), 0)
                            .PmtByNationalAcctParent = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PmtByNationalAcctParent"), 0)
                            .PrimaryAddrKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PrimaryAddrKey"), 0)
                            .PrimaryCntctKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PrimaryCntctKey"), 0)
                            .PrintDunnMsg = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("PrintDunnMsg"), 0)
                            .ReqCreditLimit = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("ReqCreditLimit"), 0D)
                            .ReqPO = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ReqPO"), 0)
                            .RetntPct = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("RetntPct"), 0D)
                            .SalesSourceKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("SalesSourceKey"), 0)
                            .ShipPriority = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("ShipPriority"), 0)
                            .Status = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("Status"), 0)
                            .StdIndusCodeID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("StdIndusCodeID"), Nothing, True)
                            .StmtCycleKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("StmtCycleKey"), 0)
                            .StmtFormKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("StmtFormKey"), 0)
                            .TradeDiscPct = SqlConnectionManager.GetDecimalValue(rdrGetSalesOrders("TradeDiscPct"), 0D)
                            .UpdateCounter = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("UpdateCounter"), 0)
                            .UpdateDate = SqlConnectionManager.GetDateValue(rdrGetSalesOrders("UpdateDate"), Nothing)
                            .UpdateUserID = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UpdateUserID"), Nothing, True)
                            .UserFld1 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld1"), Nothing, True)
                            .UserFld2 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld2"), Nothing, True)
                            .UserFld3 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld3"), Nothing, True)
                            .UserFld4 = SqlConnectionManager.GetStringValue(rdrGetSalesOrders("UserFld4"), Nothing, True)
                            ' VendKey is the last customer field mapped, and it is not read into
                            ' the order.
                            .VendKey = SqlConnectionManager.GetIntegerValue(rdrGetSalesOrders("VendKey"), 0)
                        End With

                        ' A record is added only after both of its objects have been fully mapped,
                        ' so a row that fails midway is never added. Rows added before the failure
                        ' stay in the caller's list.
                        sales_orders.Add(salesOrderRec)
                    End While
                End Using
            End Using

            ' This is reached only after every row has been read and both the reader and the
            ' command have been disposed.
            res = True

        Catch ex As Exception
            ' When this runs, the list may already hold every record mapped before the failing
            ' row. A False result therefore does not mean the list is unchanged.
            res = False

            ' The exception is logged as a format argument and is not rethrown, so the caller
            ' learns of the failure only through the False result.
            AppLogger.LogMsg(LogLevel.Normal, "Error loading sales orders: {0}", ex)
        End Try

        ' This is the function's only exit point, so the result always reflects whether the Try
        ' block finished.
        Return res
    End Function

#End Region

#End Region


End Class
