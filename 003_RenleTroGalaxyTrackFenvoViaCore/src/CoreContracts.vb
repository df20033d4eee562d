Imports System.Runtime.Serialization

''' <summary>
''' Plain result of a service call: only the error code and message of CoreMessage.
''' </summary>
<Serializable()>
<DataContract>
Public Class CoreResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode)
        MyBase.New(ErrCode, "")
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' Station sign-in result: the token for later calls and the station's name.
''' </summary>
<Serializable()>
<DataContract>
Public Class CoreAuthResponse
    Inherits CoreMessage

    <DataMember> Public AuthToken As String
    <DataMember> Public StationName As String

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' One operator: id, name, hashed PIN, active flag and admin level (1 = administrator).
''' </summary>
<Serializable()>
<DataContract>
Public Class UserRecord
    Public Const TABLE_NAME As String = "Users"

    <DataMember> Public UserID As Integer
    <DataMember> Public UserName As String
    <DataMember> Public UserPin As String
    <DataMember> Public Active As Boolean
    <DataMember> Public AdminLevel As Integer

    Public Overrides Function ToString() As String
        Return UserName
    End Function
End Class

''' <summary>
''' The operator list.
''' </summary>
<Serializable()>
<DataContract>
Public Class UserListResponse
    Inherits CoreMessage

    <DataMember> Public UserList As List(Of UserRecord)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' A station's row: identity, licence, sign-in tokens and the user signed in on it.
''' </summary>
<Serializable()>
<DataContract>
Public Class StationMaster
    Inherits CoreMessage

    <DataMember> Public Name As String
    <DataMember> Public Description As String
    <DataMember> Public CreationDate As Date
    <DataMember> Public ActivationKey As String
    <DataMember> Public IPAddress As String
    <DataMember> Public AuthToken As String
    <DataMember> Public AuthTimestamp As Date
    <DataMember> Public IMSAuthToken As String
    <DataMember> Public IMSAuthTimestamp As Date
    <DataMember> Public LicenseKey As String
    <DataMember> Public UserLoggedIn As Integer
    <DataMember> Public UserName As String

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' A station program's state as it reports it.
''' </summary>
<Serializable()>
<DataContract>
Public Class StationStatus
    <DataMember> Public IsOnLine As Boolean
    <DataMember> Public IsEnabled As Boolean
    <DataMember> Public IsRunning As Boolean
End Class

''' <summary>
''' One cart.
''' </summary>
<Serializable()>
<DataContract>
Public Class CartResponse
    Inherits CoreMessage

    <DataMember> Public Cart As GalaxyCart

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' A list of carts.
''' </summary>
<Serializable()>
<DataContract>
Public Class CartListResponse
    Inherits CoreMessage

    <DataMember> Public CartList As List(Of GalaxyCart)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' An item found by UPC or code: id, short description, UPC and unit conversion factor.
''' </summary>
<Serializable()>
<DataContract>
Public Class ItemResponse
    Inherits CoreMessage

    <DataMember> Public ItemId As String
    <DataMember> Public ShortDesc As String
    <DataMember> Public UPC As String
    <DataMember> Public ConversionFactor As Double

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode)
        MyBase.New(ErrCode, "")
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' Quantity available at an item's pick location.
''' </summary>
<Serializable()>
<DataContract>
Public Class IMSQtyResponse
    Inherits CoreMessage

    <DataMember> Public AvailableQty As Integer

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode)
        MyBase.New(ErrCode, "")
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' Whether an order's customer is on hold, and why.
''' </summary>
<Serializable()>
<DataContract>
Public Class HoldStatusResponse
    Inherits CoreMessage

    <DataMember> Public OnHold As Boolean
    <DataMember> Public HoldReason As String

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode)
        MyBase.New(ErrCode, "")
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' A sales order's bill-to and ship-to addresses.
''' </summary>
<Serializable()>
<DataContract>
Public Class BillToShipToAddressResponse
    Inherits CoreMessage

    <DataMember> Public BillToAddress As SageAddress
    <DataMember> Public ShipToAddress As SageAddress

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ErrCode As ErrorCode)
        MyBase.New(ErrCode, "")
    End Sub
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' A Sage address.
''' </summary>
<Serializable()>
<DataContract>
Public Class SageAddress
    <DataMember> Public AddrName As String
    <DataMember> Public AddrLine1 As String
    <DataMember> Public AddrLine2 As String
    <DataMember> Public AddrLine3 As String
    <DataMember> Public AddrLine4 As String
    <DataMember> Public AddrLine5 As String
    <DataMember> Public City As String
    <DataMember> Public StateID As String
    <DataMember> Public PostalCode As String
    <DataMember> Public CountryID As String
    <DataMember> Public IsResidential As Boolean
End Class

''' <summary>
''' One line (distribution) of a Sage sales order with its item details and quantities.
''' </summary>
<Serializable()>
<DataContract>
Public Class SageItem
    <DataMember> Public SOLineDistKey As Integer
    <DataMember> Public SOLineNo As Integer
    <DataMember> Public ItemID As String
    <DataMember> Public Description As String
    <DataMember> Public UnitMeasID As String
    <DataMember> Public UPC As String
    <DataMember> Public CustItemNo As String
    <DataMember> Public CustItemDesc As String
    <DataMember> Public ExtCmnt As String
    <DataMember> Public BinLocation As String
    <DataMember> Public QtyOrd As Decimal
    <DataMember> Public QtyShip As Decimal
    <DataMember> Public QtyOnBO As Decimal
    <DataMember> Public QtyOpenToShip As Decimal
    <DataMember> Public QtyOnHand As Decimal
    <DataMember> Public QtyAvailable As Decimal
End Class

''' <summary>
''' A Sage sales order header with its customer, totals, addresses and shipping comments.
''' </summary>
<Serializable()>
<DataContract>
Public Class SageSalesOrder
    <DataMember> Public SOKey As Integer
    <DataMember> Public TranNo As String
    <DataMember> Public TranDate As Date
    <DataMember> Public TranCmnt As String
    <DataMember> Public Status As Integer
    <DataMember> Public dfltShipPriority As Integer
    <DataMember> Public dfltShipToAddrKey As Integer
    <DataMember> Public dfltShipDate As Date
    <DataMember> Public ShipMethodId As String
    <DataMember> Public UpdateCounter As Integer
    <DataMember> Public UpdateDate As Date
    <DataMember> Public UpdateUserID As String
    <DataMember> Public UserFld4 As String
    <DataMember> Public CustKey As Integer
    <DataMember> Public CustID As String
    <DataMember> Public CustName As String
    <DataMember> Public CustPONo As String
    <DataMember> Public GenericPackSlip As Boolean
    <DataMember> Public TotalLines As Integer
    <DataMember> Public TotalQty As Double
    <DataMember> Public BillToAddress As SageAddress
    <DataMember> Public ShipToAddress As SageAddress
    <DataMember> Public ExtComments As List(Of String)

    Public Sub New()
        ExtComments = New List(Of String)
    End Sub

    ''' <summary>
    ''' TranNo without leading zeros, as GalaxySalesOrder shows it; Nothing when TranNo is blank.
    ''' </summary>
    Public ReadOnly Property Formatted_SalesOrderNo As String
        Get
            If String.IsNullOrWhiteSpace(TranNo) Then Return Nothing
            Return TranNo.TrimStart("0"c)
        End Get
    End Property
End Class

''' <summary>
''' A Sage sales order: header and lines.
''' </summary>
<Serializable()>
<DataContract>
Public Class SageOrder
    <DataMember> Public SalesOrder As SageSalesOrder
    <DataMember> Public ItemList As List(Of SageItem)

    Public Sub New()
        SalesOrder = New SageSalesOrder
        ItemList = New List(Of SageItem)
    End Sub

    ''' <summary>
    ''' The line whose SOLineDistKey matches, or Nothing.
    ''' </summary>
    Public Function GetLineItem(SOLineDistKey As Integer) As SageItem
        Return ItemList.Find(Function(i) i.SOLineDistKey = SOLineDistKey)
    End Function
End Class

''' <summary>
''' A Sage sales order line distribution row (tsoSOLine.SOLineDist); no caller reads a field of it.
''' </summary>
Public Class tsoSOLineDist
End Class

''' <summary>
''' A Sage tsoSalesOrder row as public fields.
''' </summary>
Public Class tsoSalesOrder
    Public SOKey As Integer
    Public AckDate As Date
    Public BillToAddrKey As Integer
    Public BillToCustAddrKey As Integer
    Public BlnktRelNo As Integer
    Public BlnktSOKey As Integer
    Public ChngOrdDate As Date
    Public ChngOrdNo As Integer
    Public ChngReason As String
    Public ChngUserID As String
    Public CloseDate As Date
    Public CntctKey As Integer
    Public CompanyID As String
    Public ConfirmNo As String
    Public CreateDate As Date
    Public CreateType As Integer
    Public CreateUserID As String
    Public CreditApprovedAmt As Decimal
    Public CreditAuthUserID As String
    Public CrHold As Integer
    Public CRMOpportunityID As String
    Public CurrExchRate As Double
    Public CurrExchSchdKey As Integer
    Public CurrID As String
    Public CustClassKey As Integer
    Public CustKey As Integer
    Public CustPONo As String
    Public CustQuoteKey As Integer
    Public DfltAcctRefKey As Integer
    Public DfltCommPlanKey As Integer
    Public DfltCreatePO As Integer
    Public DfltDeliveryMeth As Integer
    Public DfltFOBKey As Integer
    Public DfltPromDate As Date
    Public DfltPurchVAddrKey As Integer
    Public DfltRequestDate As Date
    Public DfltShipDate As Date
    Public DfltShipMethKey As Integer
    Public DfltShipPriority As Integer
    Public DfltShipToAddrKey As Integer
    Public DfltShipToCAddrKey As Integer
    Public DfltShipZoneKey As Integer
    Public DfltVendKey As Integer
    Public DfltWhseKey As Integer
    Public Expiration As Date
    Public FixedCurrExchRate As Integer
    Public FreightAmt As Decimal
    Public FreightMethod As Integer
    Public Hold As Integer
    Public HoldReason As String
    Public ImportLogKey As Integer
    Public NextLineNo As Integer
    Public OpenAmt As Decimal
    Public OpenAmtHC As Decimal
    Public PmtTermsKey As Integer
    Public PrimarySperKey As Integer
    Public QuoteFormKey As Integer
    Public RecurSOKey As Integer
    Public RequireSOAck As Integer
    Public SalesAmt As Decimal
    Public SalesAmtHC As Decimal
    Public SalesSourceKey As Integer
    Public SOAckFormKey As Integer
    Public Status As Integer
    Public STaxAmt As Decimal
    Public STaxCalc As Integer
    Public STaxTranKey As Integer
    Public TradeDiscAmt As Decimal
    Public TranAmt As Decimal
    Public TranAmtHC As Decimal
    Public TranCmnt As String
    Public TranDate As Date
    Public TranID As String
    Public TranNo As String
    Public TranNoChngOrd As String
    Public TranNoRel As String
    Public TranNoRelChngOrd As String
    Public TranType As Integer
    Public UpdateCounter As Integer
    Public UpdateDate As Date
    Public UpdateUserID As String
    Public UserFld1 As String
    Public UserFld2 As String
    Public UserFld3 As String
    Public UserFld4 As String
End Class

''' <summary>
''' A sales order row with its customer row.
''' </summary>
Public Class SalesOrderRecord
    Public SO As tsoSalesOrder
    Public Customer As tarCustomer
End Class
