Option Strict On
Option Explicit On

Imports RenleTro.GalaxyTrack.FenvoVia.Core

' SQL texts, column and parameter names and messages that the service's files use by name. The
' tables and procedures they name are in Database\GalaxyTrack.sql and Database\Sage500.sql.

#Region "Station service"

Partial Public Class GalaxyTrackCoreService

    ' Stations. GetStationMaster's @name carries the caller's auth token: the station program's
    ' token is looked up first, then the IMS program's ("CDS"). Sign-in and log-off match by Name.
    Private Const SQL_SEL_STATION_MASTER As String =
        "SELECT s.Name, s.Description, s.CreationDate, s.ActivationKey, s.IPAddress, s.AuthToken, s.AuthTimestamp, s.IMSAuthToken, s.IMSAuthTimestamp, s.LicenseKey, s.UserLoggedIn, u.UserName " &
        "FROM dbo.StationMaster s LEFT JOIN dbo.Users u ON u.UserID = s.UserLoggedIn WHERE s.AuthToken = @name"
    Private Const SQL_SEL_CDS_STATION_MASTER As String =
        "SELECT s.Name, s.Description, s.CreationDate, s.ActivationKey, s.IPAddress, s.AuthToken, s.AuthTimestamp, s.IMSAuthToken, s.IMSAuthTimestamp, s.LicenseKey, s.UserLoggedIn, u.UserName " &
        "FROM dbo.StationMaster s LEFT JOIN dbo.Users u ON u.UserID = s.UserLoggedIn WHERE s.IMSAuthToken = @name"
    Private Const SQL_UPD_USER_LOGGED_IN_STATUS As String = "UPDATE dbo.StationMaster SET UserLoggedIn = @UserLoggedIn WHERE AuthToken = @name"
    Private Const SQL_UPD_CDS_USER_LOGGED_IN_STATUS As String = "UPDATE dbo.StationMaster SET UserLoggedIn = @UserLoggedIn WHERE IMSAuthToken = @name"
    Private Const SQL_UPD_DCO_LOGIN As String = "UPDATE dbo.StationMaster SET IPAddress = @ipAddress, AuthToken = @authToken, AuthTimestamp = @authTimestamp WHERE Name = @name"
    Private Const SQL_UPD_IMS_LOGIN As String = "UPDATE dbo.StationMaster SET IPAddress = @ipAddress, IMSAuthToken = @authToken, IMSAuthTimestamp = @authTimestamp WHERE Name = @name"
    ' Log-off clears the caller's token; when both programs are signed in (CDS) it clears both.
    Private Const SQL_UPD_AUTH_TOKEN As String = "UPDATE dbo.StationMaster SET AuthToken = NULL, AuthTimestamp = @authTimestamp WHERE Name = @name"
    Private Const SQL_UPD_CDS_AUTH_TOKEN As String = "UPDATE dbo.StationMaster SET AuthToken = NULL, IMSAuthToken = NULL, AuthTimestamp = @authTimestamp WHERE Name = @name"
    Private Const SQL_UPD_IMS_AUTH_TOKEN As String = "UPDATE dbo.StationMaster SET IMSAuthToken = NULL, IMSAuthTimestamp = @authTimestamp WHERE Name = @name"
    Private Const SQL_UPD_CDS_IMS_AUTH_TOKEN As String = "UPDATE dbo.StationMaster SET IMSAuthToken = NULL, AuthToken = NULL, IMSAuthTimestamp = @authTimestamp WHERE Name = @name"

    Private Const String_name As String = "Name"
    Private Const String_description As String = "Description"
    Private Const String_creationDate As String = "CreationDate"
    Private Const String_activationKey As String = "ActivationKey"
    Private Const String_ipAddress As String = "IPAddress"
    Private Const String_authToken As String = "AuthToken"
    Private Const String_authTimestamp As String = "AuthTimestamp"
    Private Const String_imsAuthToken As String = "IMSAuthToken"
    Private Const String_imsAuthTimestamp As String = "IMSAuthTimestamp"
    Private Const String_licenseKey As String = "LicenseKey"
    Private Const String_userLoggedIn As String = "UserLoggedIn"
    Private Const String_userName As String = "UserName"

    Private Const SQL_INSERT_PACKSLIP_LOG As String =
        "INSERT INTO dbo.PackSlipLog (PrintTime, CustID, SalesOrder, FileName, FullPathFileName, LocalCopy, PrintJobID, ErrorCode, HierarchyID) " &
        "VALUES (@printTime, @custID, @salesOrder, @fileName, @fullPathFileName, @localCopy, @printJobID, @errorCode, @hierarchyID)"
    Private Const SQL_INSERT_EMAIL_ALERT As String =
        "INSERT INTO dbo.EmailAlert (AlertTime, AlertType, EmailSubject, EmailBody, EmailAttachment, AlertResponse, ErrorCode, HierarchyID) " &
        "VALUES (@alertTime, @alertType, @emailSubject, @emailBody, @emailAttachment, @alertResponse, @errorCode, @hierarchyID)"
    Private Const SQL_INSERT_USER_ACTIVITY As String =
        "INSERT INTO dbo.UserActivity (ActivityTime, ActType, UserID, StationName, SalesOrder, CustID, Data) " &
        "VALUES (@activityTime, @actType, @userId, @stationName, @salesOrder, @custID, @data)"

    Private Const MSG_NOERROR As String = "No error."
    Private Const MSG_DBERROR As String = "Unable to open the GalaxyTrack database."

    ' IMS activity and pallet states written while picking and packing.
    Private Const COL_PALLET_TO_LOCATION As String = "Pallet To Location"
    Private Const COL_PalletLocationStateReadyForShipping As String = "ReadyForShipping"
    Private Const PackOrderTransaction As String = "PackOrder"
    Private Const PackItemTransaction As String = "PackItem"
    Private Const Galaxy_PackOrderTransaction As String = "GalaxyPackOrder"

    Private Const ErrMsg_Generic As String = "An unknown error occurred."
    Private Const ErrorMsg_SqlError As String = "The database statement did not change exactly one row."

    ' Messages of OpenSalesOrderForPacking; {0} is the shipment key or the sales order number.
    Private Const ret_SQLError_Connection As Integer = 1
    Private Const ret_SQLError_GetShipmentCart As Integer = 2
    Private Const ret_ShipmentHasNoCart As Integer = 3
    Private Const ret_SQLError_Shipment_Detailed As Integer = 4
    Private Const ret_InvalidShipment As Integer = 5
    Private Const ret_GalaxySO_SQLProblem As Integer = 6
    Private Const ret_GalaxySO_Missing As Integer = 7
    Private Const ret_GalaxySO_WrongStatus As Integer = 8
    Private Const ret_GalaxySO_NotStagedForPacking As Integer = 9
    Private Const ret_SQLError_SageSO_Problem As Integer = 10
    Private Const ret_SageSO_Missing As Integer = 11
    Private Const ret_SageSO_OrderUpdated As Integer = 12
    Private Const ret_SQLError_SalesOrder_Problems As Integer = 13
    Private Const ret_SQLError_Shipment_Problems As Integer = 14

    Private Shared Function AppErrStr(ByVal id As Integer) As String
        Select Case id
            Case ret_SQLError_Connection : Return "Unable to connect to the database."
            Case ret_SQLError_GetShipmentCart : Return "Database error reading the carts of the shipment."
            Case ret_ShipmentHasNoCart : Return "Shipment {0} has no carts."
            Case ret_SQLError_Shipment_Detailed : Return "Database error reading the shipment and its items."
            Case ret_InvalidShipment : Return "Shipment {0} does not exist."
            Case ret_GalaxySO_SQLProblem : Return "Database error reading the GalaxyTrack sales order."
            Case ret_GalaxySO_Missing : Return "GalaxyTrack sales order {0} does not exist."
            Case ret_GalaxySO_WrongStatus : Return "Sales order {0} is archived."
            Case ret_GalaxySO_NotStagedForPacking : Return "Sales order {0} is not staged for packing."
            Case ret_SQLError_SageSO_Problem : Return "Database error reading the Sage sales order."
            Case ret_SageSO_Missing : Return "Sales order {0} is not in Sage."
            Case ret_SageSO_OrderUpdated : Return "Sales order {0} has changed in Sage and was released for picking again."
            Case ret_SQLError_SalesOrder_Problems : Return "Database error updating the sales order."
            Case ret_SQLError_Shipment_Problems : Return "Database error updating the shipment."
            Case Else : Return "Unknown error."
        End Select
    End Function

    ' Message ids of GetMessageText.
    Private Const UNKNOWN_ERROR_OCCURRED As Integer = 1
    Private Const SQL_ERROR_TRANSACTION_FAILED As Integer = 2
    Private Const SAGE_SHIPPING_ERROR_OCCURRED As Integer = 3

    Private Shared Function GetMessageText(ByVal id As Integer) As String
        Select Case id
            Case UNKNOWN_ERROR_OCCURRED : Return "An unknown error occurred."
            Case SQL_ERROR_TRANSACTION_FAILED : Return "The database transaction failed and was rolled back."
            Case SAGE_SHIPPING_ERROR_OCCURRED : Return "The shipment could not be posted to Sage."
            Case Else : Return "Unknown error."
        End Select
    End Function

End Class

''' <summary>
''' Pallet moves (IMSPalletLocation), users and customer e-mail records.
''' </summary>
Friend NotInheritable Class CoreSqlResource

    Private Sub New()
    End Sub

    Friend Const GetAllUsers As String = "SELECT UserID, UserName, UserPin, Active, AdminLevel FROM dbo.Users ORDER BY UserName"
    Friend Const Field_UserID As String = "UserID"
    Friend Const Field_UserName As String = "UserName"
    Friend Const Field_UserPin As String = "UserPin"
    Friend Const Field_Active As String = "Active"
    Friend Const Field_AdminLevel As String = "AdminLevel"

    Friend Const ParamName_Pallet As String = "@PalletID"
    Friend Const ParamName_FromLocation As String = "@FromLocation"
    Friend Const ParamName_ToLocation As String = "@ToLocation"
    Friend Const ParamName_State As String = "@State"
    Friend Const ParamName_User As String = "@User"
    Friend Const ParamName_TimeStamp As String = "@TimeStamp"
    Friend Const Field_PalletID As String = "PalletID"
    Friend Const Field_FromLocation As String = "FromLocation"
    Friend Const Field_ToLocation As String = "ToLocation"
    Friend Const Field_State As String = "State"
    Friend Const Field_User As String = "User"
    Friend Const Field_TimeStamp As String = "TimeStamp"

    ' Every move is a new row; the "empty location" forms record no origin.
    Friend Const InsertPalletMove As String =
        "INSERT INTO dbo.IMSPalletLocation (PalletID, FromLocation, ToLocation, State, [User], [TimeStamp]) VALUES (@PalletID, @FromLocation, @ToLocation, @State, @User, @TimeStamp)"
    Friend Const InsertPalletMoveFromEmptyLocation As String =
        "INSERT INTO dbo.IMSPalletLocation (PalletID, FromLocation, ToLocation, State, [User], [TimeStamp]) VALUES (@PalletID, NULL, @ToLocation, @State, @User, @TimeStamp)"
    Friend Const CreateAuditTrackingManualConversion As String = InsertPalletMove
    Friend Const CreateAuditTrackingManualConversionFromEmptyLocation As String = InsertPalletMoveFromEmptyLocation
    Friend Const GetManualConversionLocation As String = InsertPalletMove
    Friend Const GetLocationByPallet As String =
        "SELECT PalletID, FromLocation, ToLocation, State, [User], [TimeStamp] FROM dbo.IMSPalletLocation WHERE PalletID = @PalletID ORDER BY Rowid"
    Friend Const GetLatestLocationByPallet As String =
        "SELECT PalletID, FromLocation, ToLocation, State, [User], [TimeStamp] FROM dbo.IMSPalletLocation " &
        "WHERE Rowid = (SELECT MAX(Rowid) FROM dbo.IMSPalletLocation WHERE PalletID = @PalletID)"

    Friend Const GetCustomerEmailList As String =
        "SELECT CustID, CustName, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, Subject, TextBody, CreatedDate, LastProcessed FROM dbo.CustomerEmail ORDER BY CustID"
    Friend Const Field_CUSTID As String = "CustID"
    Friend Const Field_CustName As String = "CustName"
    Friend Const Field_EmailAddresses As String = "EmailAddresses"
    Friend Const Field_CCEmailAddresses As String = "CCEmailAddresses"
    Friend Const Field_ReplyToEmailAddress As String = "ReplyToEmailAddress"
    Friend Const Field_EmailSubject As String = "Subject"
    Friend Const Field_EmailBody As String = "TextBody"
    Friend Const Field_CreatedDate As String = "CreatedDate"
    Friend Const Field_ModifiedDate As String = "LastProcessed"

    Friend Const GetCriticalMsg As String = "Unable to read the user list: {0}"
    Friend Const GetErrorMsg As String = "Unable to read the customer e-mail list: {0}"
    Friend Const GetLocationErrorFormat As String = "Unable to read the latest pallet location: {0}"
    Friend Const PalletMoveFailedMsg As String = "The pallet move was not recorded: "
    Friend Const PalletNotFoundMsg As String = "Pallet not found: "

End Class

''' <summary>
''' Keys of GalaxyTrack order statements (OoSalesOrder with its lines in OoSalesOrderDetail) and
''' their log messages.
''' </summary>
Friend Enum ResourceKey
    SQL_SelectGalaxyOrderByTranNo
    SQL_SelectGalaxyOrder
    SQL_StmtUpdateGalaxySOLineItem
    SQL_StmtDeleteGalaxySOLineItem
    SQL_StmtInsertGalaxySOLineItem
    ERR_Exception
    InsertLineitemToGalaxy
    DeleteLineitemFromGalaxy
    InsertGalaxyItem
End Enum

Friend NotInheritable Class ResourceLoader

    Private Sub New()
    End Sub

    ' One row per order line, with the header columns repeated.
    Private Const SelectGalaxyOrder As String =
        "SELECT so.SOKey, so.SOUpdateCounter, so.SOUpdateDate, so.SOUpdateUserID, so.BackOrdered, so.BackOrderedBy, so.BackOrderedDate, so.Status, " &
        "so.Locked, so.LockedBy, so.LockedReason, so.Closed, so.ClosedDate, so.TranNo, so.TranDate, so.TranCmnt, so.ShipPriority, so.ShipMethodId, " &
        "so.CustKey, so.CustName, so.CustID, so.CustPONo, so.ShipToAddrKey, so.FetchDate, so.UpdateFetchDate, so.GenericPackSlip, " &
        "d.SOLineItemKey, d.QtyOrdered, d.QtyPicked, d.QtyPacked, d.QtyShipped " &
        "FROM dbo.OoSalesOrder so JOIN dbo.OoSalesOrderDetail d ON d.SOKey = so.SOKey "

    Friend Shared Function GetResourceString(ByVal key As ResourceKey) As String
        Select Case key
            Case ResourceKey.SQL_SelectGalaxyOrderByTranNo
                Return SelectGalaxyOrder & "WHERE so.TranNo = @StrTranNo ORDER BY d.SOLineItemKey"
            Case ResourceKey.SQL_SelectGalaxyOrder
                Return SelectGalaxyOrder & "WHERE so.SOKey = @SOKey ORDER BY d.SOLineItemKey"
            Case ResourceKey.SQL_StmtUpdateGalaxySOLineItem
                ' Saves the line whether or not it exists yet: one row either way.
                Return "IF EXISTS (SELECT 1 FROM dbo.OoSalesOrderDetail WHERE SOLineItemKey = @SOLineItemKey) UPDATE dbo.OoSalesOrderDetail SET SOKey = @SOKey, QtyOrdered = @QtyOrdered, QtyPicked = @QtyPicked, QtyPacked = @QtyPacked, QtyShipped = @QtyShipped WHERE SOLineItemKey = @SOLineItemKey;" & vbLf &
                       "IF NOT EXISTS (SELECT 1 FROM dbo.OoSalesOrderDetail WHERE SOLineItemKey = @SOLineItemKey) INSERT INTO dbo.OoSalesOrderDetail (SOLineItemKey, SOKey, QtyOrdered, QtyPicked, QtyPacked, QtyShipped) VALUES (@SOLineItemKey, @SOKey, @QtyOrdered, @QtyPicked, @QtyPacked, @QtyShipped);" & vbLf
            Case ResourceKey.SQL_StmtDeleteGalaxySOLineItem
                Return "DELETE FROM dbo.OoSalesOrderDetail WHERE SOLineItemKey = @SOLineItemKey"
            Case ResourceKey.SQL_StmtInsertGalaxySOLineItem
                Return "INSERT INTO dbo.OoSalesOrderDetail (SOLineItemKey, QtyOrdered, QtyPicked, QtyPacked, QtyShipped) VALUES (@SOLineItemKey, @QtyOrdered, @QtyPicked, @QtyPacked, @QtyShipped)"
            Case ResourceKey.ERR_Exception
                Return "Unable to load the GalaxyTrack sales order: {0}"
            Case ResourceKey.InsertLineitemToGalaxy
                Return "Unable to save GalaxyTrack line item {0}: {1}"
            Case ResourceKey.DeleteLineitemFromGalaxy
                Return "Unable to delete GalaxyTrack line item {0}: {1}"
            Case ResourceKey.InsertGalaxyItem
                Return "Unable to insert GalaxyTrack line item {0}: {1}"
            Case Else
                Return String.Empty
        End Select
    End Function

End Class

''' <summary>
''' Sage 500 statements. GetOrderInfo is a format string: {0} is the bracketed GalaxyTrack catalog,
''' where the item's stock (IMSInventory) comes from.
''' </summary>
Friend NotInheritable Class SageSQL

    Private Sub New()
    End Sub

    Friend Const GetOrderInfo As String =
        "SELECT so.SOKey, so.TranDate, so.TranNo, so.TranCmnt, so.DfltShipPriority AS dfltShipPriority, so.DfltShipToAddrKey AS dfltShipToAddrKey, " &
        "so.DfltShipDate AS dfltShipDate, so.Status, sm.ShipMethID AS ShipMethodId, so.UpdateCounter, so.UpdateDate, so.UpdateUserID, so.UserFld4, " &
        "so.CustPONo, c.CustID, so.CustKey, c.CustName, i.Description AS IMItemDesc, i.ItemID, d.QtyOnBO, d.QtyOpenToShip, d.QtyOrd, d.QtyShip, " &
        "u.UnitMeasID, iu.UPC, d.SOLineDistKey, l.SOLineNo, l.ExtCmnt, l.CustItemNo, l.CustItemDesc, inv.QtyOnHand, inv.QtyAvailable, inv.BinLoc " &
        "FROM dbo.tsoSalesOrder so " &
        "JOIN dbo.tsoSOLine l ON l.SOKey = so.SOKey " &
        "JOIN dbo.tsoSOLineDist d ON d.SOLineKey = l.SOLineKey " &
        "LEFT JOIN dbo.tarCustomer c ON c.CustKey = so.CustKey " &
        "LEFT JOIN dbo.ShipMethod sm ON sm.ShipMethKey = so.DfltShipMethKey " &
        "LEFT JOIN dbo.timItem i ON i.ItemKey = l.ItemKey " &
        "LEFT JOIN dbo.tciUnitMeasure u ON u.UnitMeasKey = l.UnitMeasKey " &
        "LEFT JOIN dbo.timItemUnitOfMeas iu ON iu.ItemKey = l.ItemKey AND iu.TargetUnitMeasKey = l.UnitMeasKey " &
        "LEFT JOIN (SELECT ItemID, MIN(BINLocation) AS BinLoc, SUM(Quantity) AS QtyOnHand, SUM(CASE WHEN PalletID IS NULL THEN Quantity ELSE 0 END) AS QtyAvailable " &
        "FROM {0}.dbo.IMSInventory GROUP BY ItemID) inv ON inv.ItemID = i.ItemID " &
        "WHERE so.TranNo = @pSOTranNo ORDER BY l.SOLineNo"

    ' The ship methods of the order's lines.
    Friend Const GetShippingMethods As String =
        "SELECT DISTINCT sm.ShipMethID AS ShipMethodId FROM dbo.tsoSOLine l JOIN dbo.tsoSOLineDist d ON d.SOLineKey = l.SOLineKey " &
        "JOIN dbo.ShipMethod sm ON sm.ShipMethKey = d.ShipMethKey WHERE l.SOKey = @pSOKey"

    Friend Const GetAddressBySystemId As String =
        "SELECT bt.AddrName AS BillAddrName, bt.AddrLine1 AS BillAddr1, bt.AddrLine2 AS BillAddr2, bt.AddrLine3 AS BillAddr3, bt.AddrLine4 AS BillAddr4, " &
        "bt.AddrLine5 AS BillAddr5, bt.City AS BillCity, bt.StateID AS BillStateID, bt.PostalCode AS BillPostalCode, bt.CountryID AS BillCountryID, " &
        "bt.IsResidential AS BillResidentialAddr, st.AddrName AS ShipAddrName, st.AddrLine1 AS ShipAddr1, st.AddrLine2 AS ShipAddr2, st.AddrLine3 AS ShipAddr3, " &
        "st.AddrLine4 AS ShipAddr4, st.AddrLine5 AS ShipAddr5, st.City AS ShipCity, st.StateID AS ShipStateID, st.PostalCode AS ShipPostalCode, " &
        "st.CountryID AS ShipCountryID, st.IsResidential AS ShipResidentialAddr " &
        "FROM dbo.tsoSalesOrder so LEFT JOIN dbo.SageAddress bt ON bt.AddrKey = so.BillToAddrKey LEFT JOIN dbo.SageAddress st ON st.AddrKey = so.DfltShipToAddrKey " &
        "WHERE so.TranNo = @pSOTranNo"

End Class

Friend NotInheritable Class Constants

    Private Sub New()
    End Sub

    Friend Const MsgUnknownErrorOccurred As String = "An unknown error occurred: {0}"

End Class

''' <summary>
''' Activity kinds that ApplyUserActivity acts on beyond logging them.
''' </summary>
Friend NotInheritable Class Audits

    Private Sub New()
    End Sub

    Friend Const PackSlipLogged As UserActivity.ActivityType = UserActivity.ActivityType.PackPackSlipPrinted

End Class

#End Region

#Region "IMS service"

Partial Public Class GalaxyTrackCoreIMSService

    Private Const CantDoCmdMsg As String = "The command could not be carried out."
    Private Const NoDataMsg As String = "No data found."
    Private Const CMN_ERR_INIT As String = "The request has not been processed."
    Private Const CMN_ERR_NO_ITEMS As String = "No items were returned."

End Class

#End Region

#Region "Reporting"

Partial Public Class GalaxyTrackCoreReporting

    ' Column names of the reports, and parameter names of the procedures that take them.
    Private Const SO_NBR As String = "SalesOrder"
    Private Const CUST_NBR As String = "CustNbr"
    Private Const BEGIN_DATE As String = "BeginDate"
    Private Const END_DATE As String = "EndDate"
    Private Const DATA_FIELD As String = "DataField"
    Private Const DATE_FORMAT_SHORT As String = "yyyy-MM-dd"
    Private Const ACT_TIME As String = "ActivityTime"
    Private Const ACT_TYPE As String = "ActType"
    Private Const USER_NAME As String = "UserName"
    Private Const STATION_NAME As String = "StationName"
    Private Const CUST_ID As String = "CustID"
    Private Const ACT_DATA As String = "Data"
    Private Const CART_ID As String = "CartID"
    Private Const SHIP_KEY As String = "ShipKey"
    Private Const STATUS As String = "Status"
    Private Const CREATE_DATE As String = "CreateDate"

    Private Const STSP_GET_USER_ACTIVITY_BY_SALES_ORDER As String = "EXEC dbo.STSP_GET_USER_ACTIVITY_BY_SALES_ORDER @SalesOrder = @SalesOrder"
    Private Const STSP_GET_USER_ACTIVITY_BY_CUSTOMER As String = "EXEC dbo.STSP_GET_USER_ACTIVITY_BY_CUSTOMER @CustNbr = @CustNbr, @BeginDate = @BeginDate, @EndDate = @EndDate"
    Private Const STSP_GET_USER_ACTIVITY_BY_DATE_RANGE As String = "EXEC dbo.STSP_GET_USER_ACTIVITY_BY_DATE_RANGE @BeginDate = @BeginDate, @EndDate = @EndDate"
    Private Const STSP_GET_USER_ACTIVITY_BY_DATAFIELD As String = "EXEC dbo.STSP_GET_USER_ACTIVITY_BY_DATAFIELD @DataField = @DataField, @BeginDate = @BeginDate, @EndDate = @EndDate"
    Private Const STSP_GET_IN_PROCESS_CART_LIST As String = "EXEC dbo.STSP_GET_IN_PROCESS_CART_LIST"

    Private Const SQL_GET_CURRENT_BO_ITEMS As String = "SELECT * FROM dbo.aView_backOrder ORDER BY trannbr, ItemID"
    Private Const FIELDNAME_SOKEY As String = "searchkey"
    Private Const FIELDNAME_CUSTNAME As String = "custname"
    Private Const FIELDNAME_CUSTID As String = "custid"
    Private Const FIELDNAME_CUSTPONO As String = "custponbr"
    Private Const FIELDNAME_TRANNO As String = "trannbr"
    Private Const FIELDNAME_TRANDATE As String = "trandate"
    Private Const FIELDNAME_ITEMID As String = "ItemID"
    Private Const FIELDNAME_QTYORDERED As String = "qtyOrdered"
    Private Const FIELDNAME_QTYPICKED As String = "QtyPicked"
    Private Const FIELDNAME_QTYPACKED As String = "qtyPacked"
    Private Const FIELDNAME_QTYSHIPPED As String = "QtyShipped"
    Private Const FIELDNAME_QTYBO As String = "QtyBO"
    Private Const FIELDNAME_DAYSONBO As String = "DaysOnBO"
    Private Const FIELDNAME_CUSTOM As String = "custom"
    Private Const FIELDNAME_PNBR As String = "ponbr"
    Private Const FIELDNAME_PETADATE As String = "Eta"
    Private Const FIELDNAME_VENDORNAME As String = "Vendor"
    Private Const FIELDNAME_POQTYORD As String = "PoQtyOrd"
    Private Const FIELDNAME_ITEMQTYONHAND As String = "invQtyOnHand"
    Private Const FIELDNAME_QTYAVAIL As String = "invQtyAvail"

    Private Const ERR_STILL_IN_PROGRESS As ErrorCode = ErrorCode.NotSet
    Private Const ERR_DB_ERROR As ErrorCode = ErrorCode.DatabaseError
    Private Const MSG_STILL_IN_PROGRESS As String = "The request is still in progress."
    Private Const MSG_CORE_DB_ERROR As String = "Unable to read the report data from the GalaxyTrack database."
    Private Const MSG_CONNECTION_FAILED As String = "Unable to connect to the GalaxyTrack database."
    Private Const MSG_MULTI_PROCESS_STATION As String = "A station is registered more than once; back orders cannot be reported."
    Private Const MSG_GET_CURRENT_BO_ITEM_ERR As String = "Unable to read the current back-order items."
    Private Const MSG_GET_IN_PROCESS_CARTS_FAILED As String = "Unable to read the in-process carts."

    ' Log formats. LEN is also used with the elapsed time as its only argument.
    Private Const EMSG_INFO_FUNCTION_EXEC_LEN As String = "Reporting call finished ({0})."
    Private Const EMSG_INFO_FUNCTION_EXEC_LEN1 As String = "{0} finished in {1} ms."
    Private Const EMSG_INFO_FUNCTION_EXEC_LEN4 As String = "{0}({1}, {2}) finished in {3} ms."
    Private Const EMSG_INFO_FUNCTION_EXEC_LEN5 As String = "{0}({1}, {2}, {3}) finished in {4} ms."
    Private Const EMSG_ERR_CONNECTION_FAILED As String = "Unable to connect to the GalaxyTrack database."
    Private Const EMSG_ERR_TEST_MULTI_PROCESS As String = "TEST_MULTI_PROCESS_STATION failed: {0}"
    Private Const EMSG_ERR_GET_CURRENT_BO_ITEMS As String = "Unable to read the current back-order items: {0}"
    Private Const EMSG_ERR_GET_IN_PROCESS_CARTS As String = "Unable to read the in-process carts: {0}"
    Private Const EMSG_ERR_GET_USER_ACTIVITY_BY_SO_NBR As String = "Unable to read user activity by sales order: {0}"
    Private Const EMSG_ERR_GET_USER_ACTIVITY_BY_CUST As String = "Unable to read user activity by customer: {0}"
    Private Const EMSG_ERR_GET_USER_ACTIVITY_BY_DATE As String = "Unable to read user activity by date range: {0}"
    Private Const EMSG_ERR_GET_USER_ACTIVITY_BY_DF As String = "Unable to read user activity by data field: {0}"

End Class

#End Region

Namespace Global.RenleTro.GalaxyTrack.FenvoVia.Core.IMS

    ''' <summary>
    ''' IMS statements of the service, in the IMS namespace where its callers look for them.
    ''' </summary>
    Friend NotInheritable Class SqlStatements

        Private Sub New()
        End Sub

        Friend Const GetSlotLocation As String =
            "SELECT SlotID AS SlotId, [Section], [Row], [Slot], [Level], SlotType FROM dbo.SlotLocations WHERE SlotID = @pSlotID"

    End Class

End Namespace
