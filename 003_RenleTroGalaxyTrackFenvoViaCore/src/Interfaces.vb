' Two plain record types hold one customer row and one unit-of-measure row as public fields, with
' no validation, defaults or behaviour beyond text output. Each class overrides ToString to write
' every field as a "Name:value" line, joined by carriage-return/line-feed in declaration order, so
' a whole record can be logged or shown at once. The two classes share no state and need no call
' order: callers fill the fields directly and read them back.
Imports System
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices
Imports System.ServiceModel

''' <summary>
''' Fields start at their type defaults, so a new instance has 0 in every number, Nothing in every
''' string and DateTime.MinValue in each date until a caller sets them.
''' </summary>
Public Class tarCustomer
    Public CustKey As Integer
    Public ABANo As String
    ''' <summary>
    ''' Int16 and Short name the same 16-bit type, so the mixed spellings in this class make no
    ''' difference to the range, which is -32768 to 32767.
    ''' </summary>
    Public AllowCustRefund As Int16
    Public AllowWriteOff As Int16
    Public BillingType As Int16
    Public BillToNationalAcctParent As Int16
    Public CompanyID As String
    Public ConsolidatedStatement As Int16
    ''' <summary>
    ''' CreateDate, DateEstab and UpdateDate are value types and cannot be Nothing, so an unset date
    ''' prints as the minimum date rather than as an empty value.
    ''' </summary>
    Public CreateDate As DateTime
    Public CreateType As Int16
    Public CreateUserID As String
    Public CreditLimit As Decimal
    Public CreditLimitAgeCat As Int16
    Public CreditLimitUsed As Int16
    Public CRMCustID As String
    Public CurrExchSchdKey As Integer
    Public CustClassKey As Integer
    Public CustID As String
    Public CustName As String
    Public CustRefNo As String
    Public DateEstab As DateTime
    Public DfltBillToAddrKey As Integer
    Public DfltItemKey As Integer
    Public DfltMaxUpCharge As Decimal
    Public DfltMaxUpChargeType As Short
    Public DfltSalesAcctKey As Integer
    Public DfltSalesReturnAcctKey As Integer
    Public DfltShipToAddrKey As Integer
    Public FinChgFlatAmt As Decimal
    Public FinChgPct As Decimal
    Public Hold As Short   
    Public ImportLogKey As Integer 
    Public NationalAcctLevelKey As Integer 
    Public PmtByNationalAcctParent As Short
    Public PrimaryAddrKey As Integer 
    Public PrimaryCntctKey As Integer 
    Public PrintDunnMsg As Short 
    Public ReqCreditLimit As Decimal 
    Public ReqPO As Short 
    Public RetntPct As Decimal 
    Public SalesSourceKey As Integer
    Public ShipPriority As Short 
    Public Status As Short
    Public StdIndusCodeID As String
    Public StmtCycleKey As Integer
    Public StmtFormKey As Integer 
    Public TradeDiscPct As Decimal 
    Public UpdateCounter As Integer
    Public UpdateDate As DateTime
    Public UpdateUserID As String
    Public UserFld1 As String
    Public UserFld2 As String
    Public UserFld3 As String
    Public UserFld4 As String
    Public VendKey As Integer

    ''' <summary>
    ''' Produces one line per field, 55 lines in all, in the same order as the declarations above. A
    ''' field added to the class will not appear in the output unless a matching entry is also added
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The & operator converts each value with Visual Basic string conversion, so a Nothing
        ' string gives an empty value (an unset ABANo prints "ABANo:") and decimals and dates
        ' follow the current culture. For example, CustKey = 5 makes the first line "CustKey:5".
        ' No line break follows the last entry, VendKey.
        Return String.Join(vbCrLf, 
                           "CustKey:" & CustKey,
                           "ABANo:" & ABANo,
                           "AllowCustRefund:" & AllowCustRefund,
                           "AllowWriteOff:" & AllowWriteOff,
                           "BillingType:" & BillingType,
                           "BillToNationalAcctParent:" & BillToNationalAcctParent,
                           "CompanyID:" & CompanyID,
                           "ConsolidatedStatement:" & ConsolidatedStatement,
                           "CreateDate:" & CreateDate,
                           "CreateType:" & CreateType,
                           "CreateUserID:" & CreateUserID,
                           "CreditLimit:" & CreditLimit,
                           "CreditLimitAgeCat:" & CreditLimitAgeCat,
                           "CreditLimitUsed:" & CreditLimitUsed,
                           "CRMCustID:" & CRMCustID,
                           "CurrExchSchdKey:" & CurrExchSchdKey,
                           "CustClassKey:" & CustClassKey,
                           "CustID:" & CustID,
                           "CustName:" & CustName,
                           "CustRefNo:" & CustRefNo,
                           "DateEstab:" & DateEstab,
                           "DfltBillToAddrKey:" & DfltBillToAddrKey,
                           "DfltItemKey:" & DfltItemKey,
                           "DfltMaxUpCharge:" & DfltMaxUpCharge,
                           "DfltMaxUpChargeType:" & DfltMaxUpChargeType,
                           "DfltSalesAcctKey:" & DfltSalesAcctKey,
                           "DfltSalesReturnAcctKey:" & DfltSalesReturnAcctKey,
                           "DfltShipToAddrKey:" & DfltShipToAddrKey,
                           "FinChgFlatAmt:" & FinChgFlatAmt,
                           "FinChgPct:" & FinChgPct,
                           "Hold:" & Hold,
                           "ImportLogKey:" & ImportLogKey,
                           "NationalAcctLevelKey:" & NationalAcctLevelKey,
                           "PmtByNationalAcctParent:" & PmtByNationalAcctParent,
                           "PrimaryAddrKey:" & PrimaryAddrKey,
                           "PrimaryCntctKey:" & PrimaryCntctKey,
                           "PrintDunnMsg:" & PrintDunnMsg,
                           "ReqCreditLimit:" & ReqCreditLimit,
                           "ReqPO:" & ReqPO,
                           "RetntPct:" & RetntPct,
                           "SalesSourceKey:" & SalesSourceKey,
                           "ShipPriority:" & ShipPriority,
                           "Status:" & Status,
                           "StdIndusCodeID:" & StdIndusCodeID,
                           "StmtCycleKey:" & StmtCycleKey,
                           "StmtFormKey:" & StmtFormKey,
                           "TradeDiscPct:" & TradeDiscPct,
                           "UpdateCounter:" & UpdateCounter,
                           "UpdateDate:" & UpdateDate,
                           "UpdateUserID:" & UpdateUserID,
                           "UserFld1:" & UserFld1,
                           "UserFld2:" & UserFld2,
                           "UserFld3:" & UserFld3,
                           "UserFld4:" & UserFld4,
                           "VendKey:" & VendKey
                           )
    End Function
End Class


''' <summary>
''' Holds one unit-of-measure row; like the customer class it has no logic beyond text output, and
''' unset fields print as 0 or as an empty value.
''' </summary>
Public Class tciUnitMeasure
	Public UnitMeasKey As Integer 'The unique identifier for a UM this is the primary key.
	Public Base As Short 
	Public CompanyID As String 
	Public MeasType As Short 'The type of measurement. It can refer to units of length, weight, time, currency, and so on.
	Public UnitMeasID As String 
	Public UpdateCounter As Integer 
    ''' <summary>
    ''' Emits six lines in declaration order. For example, with UnitMeasKey = 3 and nothing else
    ''' set, the first line is "UnitMeasKey:3", CompanyID prints as "CompanyID:" and the last line
    ''' is "UpdateCounter:0".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(vbCrLf,
                          "UnitMeasKey:" & UnitMeasKey,
                          "Base:" & Base,
                           "CompanyID:" & CompanyID,
                           "MeasType:" & MeasType,
                           "UnitMeasID:" & UnitMeasID,
                           "UpdateCounter:" & UpdateCounter
                          )
    End Function
End Class
