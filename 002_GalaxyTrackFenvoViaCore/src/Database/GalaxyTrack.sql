-- GalaxyTrack database: stations, operators, GalaxyTrack orders, shipments and carts, IMS
-- (warehouse inventory) and e-mail. Tables, columns and sizes follow the service's own SQL and
-- the parameters it binds; procedures take the parameters their callers bind and return the
-- columns the callers read. Functions outside plain SELECT: GETDATE() and DATEDIFF(day, a, b).
-- Note: many callers run a procedure by sending its bare name as command text with parameters.

-- Stations ------------------------------------------------------------------------------------

-- One row per station machine. AuthToken is the station program's session token, IMSAuthToken
-- the IMS program's; GetStationMaster finds a station by either token.
CREATE TABLE dbo.StationMaster (
    Name VARCHAR(50) NOT NULL,
    Description VARCHAR(100),
    CreationDate DATETIME,
    ActivationKey VARCHAR(100),
    IPAddress VARCHAR(50),
    AuthToken VARCHAR(50),
    AuthTimestamp DATETIME,
    IMSAuthToken VARCHAR(50),
    IMSAuthTimestamp DATETIME,
    LicenseKey VARCHAR(500),
    UserLoggedIn INT
)
GO

-- The station list the control panel edits.
CREATE TABLE dbo.STATION (
    StationName VARCHAR(50) NOT NULL,
    Description VARCHAR(100),
    DateAdded DATETIME,
    ActivationKey VARCHAR(100),
    DNSName VARCHAR(50),
    LicenseKey VARCHAR(500),
    AuthToken VARCHAR(50),
    AuthTimeStamp DATETIME
)
GO

-- Operators (UserRecord.TABLE_NAME = "Users").
CREATE TABLE dbo.Users (
    UserID INT IDENTITY(1,1) PRIMARY KEY,
    UserName VARCHAR(50) NOT NULL,
    UserPin VARCHAR(100),
    Active BIT NOT NULL DEFAULT (1),
    AdminLevel INT NOT NULL DEFAULT (0)
)
GO

-- Activity log written by the stations and read by the reports.
CREATE TABLE dbo.UserActivity (
    ActivityTime DATETIME NOT NULL,
    ActType VARCHAR(50) NOT NULL,
    UserID INT,
    StationName VARCHAR(30) NOT NULL,
    SalesOrder VARCHAR(10),
    CustID VARCHAR(12),
    Data VARCHAR(100)
)
GO

-- E-mail ----------------------------------------------------------------------------------------

-- Pack-list e-mail settings per customer (CustomerEmailRecord.TABLE_NAME = "CustomerEmail").
CREATE TABLE dbo.CustomerEmail (
    RowId INT IDENTITY(1,1) PRIMARY KEY,
    CustID VARCHAR(50) NOT NULL,
    CustName VARCHAR(500),
    EmailAddresses VARCHAR(500),
    CCEmailAddresses VARCHAR(500),
    ReplyToEmailAddress VARCHAR(50),
    Subject VARCHAR(200),
    TextBody VARCHAR(2048),
    CreatedDate DATETIME,
    LastProcessed DATETIME
)
GO

-- Recipients per e-mail alert type.
CREATE TABLE dbo.AlertEmail (
    AlertType INT NOT NULL,
    AlertDesc VARCHAR(100),
    EmailAddresses VARCHAR(500),
    CCEmailAddresses VARCHAR(500),
    ReplyToEmailAddress VARCHAR(50),
    CreatedDate DATETIME,
    LastProcessed DATETIME
)
GO

-- Alerts waiting to be e-mailed; ProcessTime, ErrorCode and ErrorMsg record the outcome.
CREATE TABLE dbo.EmailAlert (
    EmailAlertKey INT IDENTITY(1,1) PRIMARY KEY,
    AlertTime DATETIME NOT NULL,
    AlertType INT NOT NULL,
    EmailSubject VARCHAR(250),
    EmailBody VARCHAR(1000),
    EmailAttachment VARCHAR(250),
    AlertResponse VARCHAR(250),
    ErrorCode INT,
    HierarchyID INT,
    ProcessTime DATETIME,
    ErrorMsg VARCHAR(5000)
)
GO

-- Printed pack slips waiting to be e-mailed; ProcessTimestamp marks them done.
CREATE TABLE dbo.PackSlipLog (
    PackListKey INT IDENTITY(1,1) PRIMARY KEY,
    PrintTime DATETIME NOT NULL,
    CustID VARCHAR(50),
    SalesOrder VARCHAR(50),
    FileName VARCHAR(50),
    FullPathFileName VARCHAR(250),
    LocalCopy BIT,
    PrintJobID INT,
    ErrorCode INT,
    HierarchyID INT,
    ProcessTimestamp DATETIME,
    ErrorMsg VARCHAR(5000)
)
GO

-- GalaxyTrack orders, shipments, carts --------------------------------------------------------

-- GalaxyTrack's copy of a Sage sales order header with its picking state.
CREATE TABLE dbo.OoSalesOrder (
    SOKey INT NOT NULL,
    SOUpdateCounter INT,
    SOUpdateDate DATETIME,
    SOUpdateUserID VARCHAR(30),
    BackOrdered BIT,
    BackOrderedBy VARCHAR(30),
    BackOrderedDate DATETIME,
    Status INT,
    Locked BIT,
    LockedBy VARCHAR(30),
    LockedReason INT,
    Closed BIT,
    ClosedDate DATETIME,
    TranNo VARCHAR(10),
    TranDate DATETIME,
    TranCmnt VARCHAR(50),
    ShipPriority INT,
    ShipMethodId VARCHAR(30),
    CustKey INT,
    CustName VARCHAR(40),
    CustID VARCHAR(12),
    CustPONo VARCHAR(15),
    ShipToAddrKey INT,
    FetchDate DATETIME,
    UpdateFetchDate DATETIME,
    GenericPackSlip BIT
)
GO

-- One row per order line (SOLineItemKey is Sage's SOLineDistKey); ItemID feeds the back-order view.
CREATE TABLE dbo.OoSalesOrderDetail (
    SOLineItemKey INT NOT NULL,
    SOKey INT,
    ItemID VARCHAR(30),
    QtyOrdered DECIMAL(18,4) DEFAULT (0),
    QtyPicked DECIMAL(18,4) DEFAULT (0),
    QtyPacked DECIMAL(18,4) DEFAULT (0),
    QtyShipped DECIMAL(18,4) DEFAULT (0)
)
GO

CREATE TABLE dbo.OoShipment (
    ShipKey INT IDENTITY(1,1) PRIMARY KEY,
    SOKey INT NOT NULL,
    CreateDate DATETIME,
    Closed BIT NOT NULL DEFAULT (0),
    Status INT,
    ClosedDate DATETIME,
    UserID INT
)
GO

CREATE TABLE dbo.OoShipmentDetail (
    ShipKey INT NOT NULL,
    SerialKey INT,
    QtyPicked DECIMAL(18,4),
    Status INT
)
GO

CREATE TABLE dbo.OoCart (
    CartID VARCHAR(50) NOT NULL,
    ShipKey INT,
    Status INT,
    CreateDate DATETIME,
    SOKey INT
)
GO

CREATE TABLE dbo.OoCartDetail (
    ShipKey INT NOT NULL
)
GO

-- Items picked into totes; the archive has the same column order ("insert ... select *").
CREATE TABLE dbo.OoShipmentPickerList (
    ItemID VARCHAR(50),
    UserID VARCHAR(50),
    SlotID VARCHAR(50),
    ToteID VARCHAR(50),
    IsPicked BIT
)
GO

CREATE TABLE dbo.OoShipmentPickerList_archive (
    ItemID VARCHAR(50),
    UserID VARCHAR(50),
    SlotID VARCHAR(50),
    ToteID VARCHAR(50),
    IsPicked BIT
)
GO

-- IMS: items, slots, pallets, inventory -----------------------------------------------------

CREATE TABLE dbo.ItemMaster (
    ItemID VARCHAR(50) NOT NULL,
    Description VARCHAR(100),
    Source VARCHAR(100)
)
GO

CREATE TABLE dbo.itemm (
    itemid VARCHAR(50) NOT NULL,
    itemdsc VARCHAR(100),
    itemsrc VARCHAR(100)
)
GO

CREATE TABLE dbo.itemum (
    itemid VARCHAR(50) NOT NULL,
    umea VARCHAR(50),
    convf INT,
    barc VARCHAR(50)
)
GO

-- Units of measure per item (QtyCompare is the conversion factor).
CREATE TABLE dbo.im_itemumstnd (
    idItemUnitMeasureType INT IDENTITY(1,1) PRIMARY KEY,
    ItemID VARCHAR(50) NOT NULL,
    UnitOfMeasure VARCHAR(50),
    QtyCompare INT,
    Barcode VARCHAR(50)
)
GO

CREATE TABLE dbo.SlotLocations (
    SlotID VARCHAR(10) NOT NULL,
    [Section] VARCHAR(10),
    [Row] VARCHAR(10),
    [Slot] VARCHAR(10),
    [Level] VARCHAR(10),
    SlotType VARCHAR(10)
)
GO

-- Items reserved to a slot.
CREATE TABLE dbo.SlotLocationDetails (
    SlotID VARCHAR(10) NOT NULL,
    ItemID VARCHAR(50)
)
GO

-- Items reserved to a slot by the slot update; a row with no ItemID marks a slot it has written.
CREATE TABLE dbo.SlotReservedProducts (
    SlotID VARCHAR(10) NOT NULL,
    ItemID VARCHAR(50)
)
GO

-- A slot's reserved items, as the slot lookups read them: the insert's and the update's.
CREATE VIEW dbo.SlotItems AS
SELECT SlotID, ItemID FROM dbo.SlotLocationDetails UNION SELECT SlotID, ItemID FROM dbo.SlotReservedProducts WHERE ItemID IS NOT NULL
GO

-- The slot update and delete reach SlotLocations under these names (views, written through).
CREATE VIEW dbo.SlotLocation AS SELECT SlotID, SlotType FROM dbo.SlotLocations
GO

CREATE VIEW dbo.Locations AS SELECT SlotID AS LocID FROM dbo.SlotLocations
GO

CREATE TABLE dbo.LocationsCapacity (
    LocID VARCHAR(10) NOT NULL
)
GO

CREATE TABLE dbo.PalletReceipt (
    PalletID VARCHAR(50) NOT NULL,
    PONumber VARCHAR(50),
    Vendor VARCHAR(50),
    PutAway INT,
    CreatedBy VARCHAR(50),
    CreatedDttm DATETIME
)
GO

CREATE TABLE dbo.PalletReceiptDetail (
    PalletID VARCHAR(50) NOT NULL
)
GO

-- Pallet (and cart) moves, one row per move; the row with the highest Rowid is the latest.
CREATE TABLE dbo.IMSPalletLocation (
    Rowid INT IDENTITY(1,1) PRIMARY KEY,
    PalletID VARCHAR(50) NOT NULL,
    FromLocation VARCHAR(50),
    ToLocation VARCHAR(50),
    State VARCHAR(20),
    [User] VARCHAR(50),
    [TimeStamp] DATETIME
)
GO

CREATE TABLE dbo.PalletLocHist (
    PalletID VARCHAR(50) NOT NULL,
    FromLocation VARCHAR(50),
    ToLocation VARCHAR(50),
    State VARCHAR(20),
    [User] VARCHAR(50),
    [Timestamp] DATETIME
)
GO

-- The pallet insert and the history delete reach the same rows under these names (views, written through).
CREATE VIEW dbo.PalletLocation AS
SELECT PalletID, FromLocation, ToLocation, State, [User] AS CreatedBy, [TimeStamp] AS CreatedDttm FROM dbo.IMSPalletLocation
GO

CREATE VIEW dbo.PalletLocationHistory AS
SELECT PalletID, FromLocation, ToLocation, State, [User] AS CreatedBy, [Timestamp] AS CreatedDttm FROM dbo.PalletLocHist
GO

CREATE VIEW dbo.PalletHistory AS
SELECT PalletID, FromLocation, ToLocation, State, [User], [Timestamp] AS TS FROM dbo.PalletLocHist
GO

CREATE TABLE dbo.Inventory (
    pk INT IDENTITY(1,1) PRIMARY KEY,
    ItemID VARCHAR(50),
    Location VARCHAR(50),
    BINLocation VARCHAR(50),
    PalletID VARCHAR(50),
    Qty INT,
    rowver ROWVERSION
)
GO

-- Stock by item and slot (BINLocation). Location is the storage type ('Reserve' = pick area);
-- PalletID is NULL for loose stock at the slot, or the pallet or cart holding it.
CREATE TABLE dbo.IMSInventory (
    pk INT IDENTITY(1,1) PRIMARY KEY,
    ItemID VARCHAR(50) NOT NULL,
    Location VARCHAR(50),
    BINLocation VARCHAR(50),
    PalletID VARCHAR(50),
    Quantity INT NOT NULL DEFAULT (0),
    RowVer ROWVERSION
)
GO

CREATE TABLE dbo.IMSActivity (
    RowID INT IDENTITY(1,1) PRIMARY KEY,
    [timestamp] DATETIME NOT NULL,
    TransactionType VARCHAR(50),
    Activity VARCHAR(50),
    BinLoc VARCHAR(50),
    Slot VARCHAR(10),
    PalletID VARCHAR(50),
    ItemID VARCHAR(50),
    Qty INT,
    Comment VARCHAR(500),
    [User] VARCHAR(50)
)
GO

-- Back orders ----------------------------------------------------------------------------------

-- Back-ordered lines of open GalaxyTrack orders, with GalaxyTrack stock of the item. memo is the
-- item id the IMS back-order lookup filters on; purchase-order columns have no source here.
CREATE VIEW dbo.aView_backOrder AS
SELECT so.SOKey AS searchkey, so.Status AS status, so.CustName AS custname,
    so.BackOrderedDate AS backOrderedDate, so.CustID AS custid, so.CustPONo AS custponbr,
    so.TranNo AS trannbr, so.TranDate AS trandate, d.ItemID AS ItemID, d.ItemID AS memo,
    d.QtyOrdered AS qtyOrdered, d.QtyPicked AS QtyPicked, d.QtyPacked AS qtyPacked,
    d.QtyShipped AS QtyShipped, d.QtyOrdered - d.QtyShipped AS QtyBO,
    DATEDIFF(day, so.BackOrderedDate, GETDATE()) AS DaysOnBO,
    CAST(NULL AS VARCHAR(30)) AS custom, CAST(NULL AS VARCHAR(30)) AS ponbr,
    CAST(NULL AS VARCHAR(30)) AS Eta, CAST(NULL AS VARCHAR(50)) AS Vendor,
    CAST(NULL AS VARCHAR(30)) AS PoQtyOrd,
    (SELECT SUM(i.Quantity) FROM dbo.IMSInventory i WHERE i.ItemID = d.ItemID) AS invQtyOnHand,
    (SELECT SUM(i.Quantity) FROM dbo.IMSInventory i WHERE i.ItemID = d.ItemID AND i.PalletID IS NULL) AS invQtyAvail
FROM dbo.OoSalesOrder so
JOIN dbo.OoSalesOrderDetail d ON d.SOKey = so.SOKey
WHERE so.BackOrdered = 1 AND COALESCE(so.Closed, 0) = 0 AND d.QtyOrdered > d.QtyShipped
GO

-- Procedures: GalaxyTrack order lines -----------------------------------------------------------

CREATE PROCEDURE dbo.apispUpdateGalaxyOrderLineQtyPicked @LineId INT, @NewQty FLOAT
AS
UPDATE dbo.OoSalesOrderDetail SET QtyPicked = @NewQty WHERE SOLineItemKey = @LineId;
GO

CREATE PROCEDURE dbo.apispUpdateGalaxyOrderLineQtyPacked @LineId INT, @NewQty FLOAT
AS
UPDATE dbo.OoSalesOrderDetail SET QtyPacked = @NewQty WHERE SOLineItemKey = @LineId;
GO

CREATE PROCEDURE dbo.apispUpdateGalaxyOrderLineQtyShipped @LineId INT, @NewQty FLOAT
AS
UPDATE dbo.OoSalesOrderDetail SET QtyShipped = @NewQty WHERE SOLineItemKey = @LineId;
GO

CREATE PROCEDURE dbo.apispUpdateGalaxyOrderLineQtyOrdered @LineId INT, @NewQty FLOAT
AS
UPDATE dbo.OoSalesOrderDetail SET QtyOrdered = @NewQty WHERE SOLineItemKey = @LineId;
GO

-- A cancelled pick gives its shipment back: the shipment and its items are removed.
CREATE PROCEDURE dbo.apispReturnGalaxyShipmentToSO @ShipKey INT
AS
DELETE FROM dbo.OoShipmentDetail WHERE ShipKey = @ShipKey;
DELETE FROM dbo.OoShipment WHERE ShipKey = @ShipKey;
GO

-- An order opened again: its shipment is reopened and the items' picked quantities cleared.
CREATE PROCEDURE dbo.apispResetGalaxyShipmentPicked @ShipKey INT
AS
UPDATE dbo.OoShipmentDetail SET QtyPicked = 0 WHERE ShipKey = @ShipKey;
UPDATE dbo.OoShipment SET Closed = 0, ClosedDate = NULL WHERE ShipKey = @ShipKey;
GO

-- Procedures: stock for picking (IMSInventory) -------------------------------------------------

-- Reserve (pick area) quantity of an item at a slot, as text; no row = no reserve stock there.
CREATE PROCEDURE dbo.apispGetGalaxyQuantityForItemSlotLocation @ItemID VARCHAR(50), @SlotLocation VARCHAR(50)
AS
SELECT CAST(Quantity AS VARCHAR(20)) AS QtyAvailable FROM dbo.IMSInventory
WHERE ItemID = @ItemID AND BINLocation = @SlotLocation AND Location = 'Reserve' AND PalletID IS NULL;
GO

-- A pick takes its quantity (the caller passes it in @ShippingUid) out of the loose reserve
-- stock of the item at the slot; 0 rows sends the caller to apispGetGalaxyItemSourceStorageDetail.
CREATE PROCEDURE dbo.apispUpdateGalaxyOrderLineQtyPickedForShipping @ShippingUid INT, @ItemID VARCHAR(50), @SlotLocation VARCHAR(50)
AS
UPDATE dbo.IMSInventory SET Quantity = Quantity - @ShippingUid
WHERE ItemID = @ItemID AND BINLocation = @SlotLocation AND Location = 'Reserve' AND PalletID IS NULL;
GO

-- Adds @QtyPicked (negative for a pick) to one stock row of the storage type at the slot.
CREATE PROCEDURE dbo.apispGetGalaxyItemSourceStorageDetail @ItemID VARCHAR(50), @StorageType VARCHAR(50), @SlotLocation VARCHAR(50), @QtyPicked FLOAT
AS
UPDATE dbo.IMSInventory SET Quantity = Quantity + @QtyPicked
WHERE pk = (SELECT MIN(pk) FROM dbo.IMSInventory WHERE ItemID = @ItemID AND Location = @StorageType AND BINLocation = @SlotLocation);
GO

-- Returns a quantity (the caller passes it in @ShippingUid) to the reserve stock at the slot.
CREATE PROCEDURE dbo.apispUpdateGalaxyShippingDetailStatus @ShippingUid INT, @ItemID VARCHAR(50), @SlotLocation VARCHAR(50)
AS
UPDATE dbo.IMSInventory SET Quantity = Quantity + @ShippingUid
WHERE ItemID = @ItemID AND BINLocation = @SlotLocation AND Location = 'Reserve' AND PalletID IS NULL;
GO

-- What a cart (or pallet) @LocationID holds: item (returned as PalletID), quantity, slot picked from.
CREATE PROCEDURE dbo.apispGetGalaxyPalletListForLocationAndItem @LocationID VARCHAR(50)
AS
SELECT ItemID AS PalletID, Quantity AS QtyAvailable, BINLocation AS PickLoc FROM dbo.IMSInventory WHERE PalletID = @LocationID;
GO

CREATE PROCEDURE dbo.apispGetGalaxyQuantityForPalletID @ItemID VARCHAR(50), @SlotLocation VARCHAR(50), @LocationID VARCHAR(50)
AS
SELECT Quantity AS QtyAvailable FROM dbo.IMSInventory WHERE ItemID = @ItemID AND BINLocation = @SlotLocation AND PalletID = @LocationID;
GO

CREATE PROCEDURE dbo.apispUpdateGalaxyQuantityForItemLocation @QtyPicked INT, @ItemID VARCHAR(50), @SlotLocation VARCHAR(50), @LocationID VARCHAR(50)
AS
UPDATE dbo.IMSInventory SET Quantity = @QtyPicked WHERE ItemID = @ItemID AND BINLocation = @SlotLocation AND PalletID = @LocationID;
GO

CREATE PROCEDURE dbo.apispInsertGalaxyQuantityForItemLocation @ItemID VARCHAR(50), @StorageType VARCHAR(50), @SlotLocation VARCHAR(50), @LocationID VARCHAR(50), @QtyPicked INT
AS
INSERT INTO dbo.IMSInventory (ItemID, Location, BINLocation, PalletID, Quantity) VALUES (@ItemID, @StorageType, @SlotLocation, @LocationID, @QtyPicked);
GO

CREATE PROCEDURE dbo.apispCreateImsActivity @Timestamp DATETIME, @TransactionType VARCHAR(50), @Activity VARCHAR(50), @Location VARCHAR(50), @PalletID VARCHAR(50), @ItemID VARCHAR(50), @Quantity VARCHAR(20), @Comment VARCHAR(500), @User VARCHAR(50)
AS
INSERT INTO dbo.IMSActivity ([timestamp], TransactionType, Activity, BinLoc, PalletID, ItemID, Qty, Comment, [User])
VALUES (@Timestamp, @TransactionType, @Activity, @Location, @PalletID, @ItemID, @Quantity, @Comment, @User);
GO

-- Procedures: IMS updates -----------------------------------------------------------------------

CREATE PROCEDURE dbo.usp_IMSPalletReceipt_Upd @PalletID VARCHAR(50), @PONumber VARCHAR(50), @Vendor VARCHAR(50), @PutAway VARCHAR(1), @UserID VARCHAR(50), @TS DATETIME
AS
UPDATE dbo.PalletReceipt SET PONumber = @PONumber, Vendor = @Vendor, PutAway = @PutAway, CreatedBy = @UserID, CreatedDttm = @TS
WHERE PalletID = @PalletID;
GO

-- A pallet move: a new location row plus its history row.
CREATE PROCEDURE dbo.usp_IMSPalletLocation_Upd @PalletID VARCHAR(50), @ToLocation VARCHAR(50), @FromLocation VARCHAR(50), @State VARCHAR(20), @UserID VARCHAR(50), @TS DATETIME
AS
INSERT INTO dbo.IMSPalletLocation (PalletID, FromLocation, ToLocation, State, [User], [TimeStamp]) VALUES (@PalletID, @FromLocation, @ToLocation, @State, @UserID, @TS);
INSERT INTO dbo.PalletLocHist (PalletID, FromLocation, ToLocation, State, [User], [Timestamp]) VALUES (@PalletID, @FromLocation, @ToLocation, @State, @UserID, @TS);
GO

-- Corrects the pallet's latest location row.
CREATE PROCEDURE dbo.usp_IMSPalletLocation_ReportEdit @PalletID VARCHAR(50), @ToLocation VARCHAR(50), @FromLocation VARCHAR(50), @State VARCHAR(20), @UserID VARCHAR(50), @TS DATETIME
AS
UPDATE dbo.IMSPalletLocation SET FromLocation = @FromLocation, ToLocation = @ToLocation, State = @State, [User] = @UserID, [TimeStamp] = @TS
WHERE Rowid = (SELECT MAX(Rowid) FROM dbo.IMSPalletLocation WHERE PalletID = @PalletID);
GO

CREATE PROCEDURE dbo.usp_InventoryMaster_Upd @id VARCHAR(20), @ItemID VARCHAR(50), @Location VARCHAR(50), @BINLocation VARCHAR(50), @PalletId VARCHAR(50), @Qty VARCHAR(20)
AS
UPDATE dbo.Inventory SET ItemID = @ItemID, Location = @Location, BINLocation = @BINLocation, PalletID = @PalletId, Qty = @Qty
WHERE pk = @id;
GO

-- Procedures: IMS slot, item and pallet lookups ------------------------------------------------

-- The slots whose SlotID or Section is @SlotID, one row per slot.
CREATE PROCEDURE dbo.spLowOrderPick_SlotLocationsForDeposit20 @SlotID VARCHAR(10)
AS
SELECT SlotID, [Section] AS SectionID, [Row] AS RowID, [Slot] AS SubRowID, [Level] AS LevelID, SlotType FROM dbo.SlotLocations WHERE SlotID = @SlotID OR [Section] = @SlotID;
GO

-- Pick slots: one row per item reserved to a slot.
CREATE PROCEDURE dbo.spLowOrderPick_SlotLocationsForPick20 @SlotID VARCHAR(10)
AS
SELECT s.SlotID, s.[Section] AS SectionID, s.[Row] AS RowID, s.[Slot] AS SubRowID, s.[Level] AS LevelID, s.SlotType, d.ItemID
FROM dbo.SlotLocations s JOIN dbo.SlotItems d ON d.SlotID = s.SlotID
WHERE s.SlotID = @SlotID OR s.[Section] = @SlotID;
GO

-- Substitute destinations: every slot, with its reserved items if any.
CREATE PROCEDURE dbo.spSubstitute_SlotLocationsForDestination20 @SlotID VARCHAR(10)
AS
SELECT s.SlotID, s.[Section] AS SectionID, s.[Row] AS RowID, s.[Slot] AS SubRowID, s.[Level] AS LevelID, s.SlotType, d.ItemID
FROM dbo.SlotLocations s LEFT JOIN dbo.SlotItems d ON d.SlotID = s.SlotID
WHERE s.SlotID = @SlotID OR s.[Section] = @SlotID;
GO

CREATE PROCEDURE dbo.spSubstitute_SlotLocationsForSource20 @SlotID VARCHAR(10)
AS
SELECT d.SlotID, d.ItemID FROM dbo.SlotItems d JOIN dbo.SlotLocations s ON s.SlotID = d.SlotID
WHERE s.SlotID = @SlotID OR s.[Section] = @SlotID;
GO

CREATE PROCEDURE dbo.spFallThroughDeposits_DepositSlots20 @SlotID VARCHAR(10)
AS
SELECT SlotID, ItemID FROM dbo.SlotReservedProducts WHERE SlotID = @SlotID;
GO

-- Items on a pallet with their units of measure.
CREATE PROCEDURE dbo.spItems_ItemIDForPallet20 @PalletID VARCHAR(50)
AS
SELECT i.ItemID, m.Description, m.Source, u.idItemUnitMeasureType AS umKey, u.UnitOfMeasure, u.QtyCompare AS ConversionFactor, u.Barcode
FROM dbo.Inventory i JOIN dbo.ItemMaster m ON m.ItemID = i.ItemID LEFT JOIN dbo.im_itemumstnd u ON u.ItemID = i.ItemID
WHERE i.PalletID = @PalletID;
GO

CREATE PROCEDURE dbo.spPallets_GetPalletData20 @PalletID VARCHAR(50)
AS
SELECT PalletID, PONumber, Vendor, PutAway, CreatedBy AS [User], CreatedDttm AS [TimeStamp] FROM dbo.PalletReceipt WHERE PalletID = @PalletID;
GO

-- Receipts not yet put away (@PalletID is bound as NULL and not used).
CREATE PROCEDURE dbo.spPallets_GetOpenPalletData20 @PalletID VARCHAR(50) = NULL
AS
SELECT PalletID, PONumber, Vendor, PutAway, CreatedBy AS [User], CreatedDttm AS [TimeStamp] FROM dbo.PalletReceipt WHERE COALESCE(PutAway, 0) = 0;
GO

-- Procedures: e-mail --------------------------------------------------------------------------

CREATE PROCEDURE dbo.spEmailCustomerGet @CustID VARCHAR(50)
AS
SELECT CustID, CustName, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, Subject, TextBody, CreatedDate, LastProcessed
FROM dbo.CustomerEmail WHERE CustID = @CustID;
GO

CREATE PROCEDURE dbo.spEmailAlertGet @AlertType INT
AS
SELECT AlertType, AlertDesc, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, CreatedDate, LastProcessed
FROM dbo.AlertEmail WHERE AlertType = @AlertType;
GO

-- The @RowCount oldest pack slips not yet processed.
CREATE PROCEDURE dbo.spEmailPackSlipLogsGet @RowCount INT
AS
SELECT p.PackListKey, p.PrintTime, p.CustID, p.SalesOrder, p.FileName, p.FullPathFileName, p.LocalCopy, p.ProcessTimestamp, p.ErrorCode, p.ErrorMsg
FROM dbo.PackSlipLog p
WHERE p.ProcessTimestamp IS NULL
AND (SELECT COUNT(*) FROM dbo.PackSlipLog q WHERE q.ProcessTimestamp IS NULL AND q.PackListKey < p.PackListKey) < @RowCount
ORDER BY p.PackListKey;
GO

CREATE PROCEDURE dbo.spEmailPackSlipLogUpdate @ProcessTimestamp DATETIME, @ErrorCode INT, @ErrorMsg VARCHAR(5000), @PackListKey BIGINT
AS
UPDATE dbo.PackSlipLog SET ProcessTimestamp = @ProcessTimestamp, ErrorCode = @ErrorCode, ErrorMsg = @ErrorMsg WHERE PackListKey = @PackListKey;
GO

-- Procedures: reports ---------------------------------------------------------------------------

-- 0 when no station name is registered twice; the back-order reports refuse to run otherwise.
CREATE PROCEDURE dbo.TEST_MULTI_PROCESS_STATION
AS
SELECT COUNT(*) FROM (SELECT Name FROM dbo.StationMaster GROUP BY Name HAVING COUNT(*) > 1) m;
GO

-- A part of a sales order number finds every order that contains it.
CREATE PROCEDURE dbo.STSP_GET_USER_ACTIVITY_BY_SALES_ORDER @SalesOrder VARCHAR(10)
AS
SELECT a.ActivityTime, a.ActType, u.UserName, a.StationName, a.SalesOrder, a.CustID, a.Data
FROM dbo.UserActivity a LEFT JOIN dbo.Users u ON u.UserID = a.UserID
WHERE a.SalesOrder LIKE '%' + @SalesOrder + '%' ORDER BY a.ActivityTime;
GO

-- Dates arrive as text (yyyy-MM-dd); both days are included whole.
CREATE PROCEDURE dbo.STSP_GET_USER_ACTIVITY_BY_CUSTOMER @CustNbr VARCHAR(12), @BeginDate VARCHAR(50), @EndDate VARCHAR(50)
AS
SELECT a.ActivityTime, a.ActType, u.UserName, a.StationName, a.SalesOrder, a.CustID, a.Data
FROM dbo.UserActivity a LEFT JOIN dbo.Users u ON u.UserID = a.UserID
WHERE a.CustID = @CustNbr AND DATEDIFF(day, @BeginDate, a.ActivityTime) >= 0 AND DATEDIFF(day, a.ActivityTime, @EndDate) >= 0
ORDER BY a.ActivityTime;
GO

CREATE PROCEDURE dbo.STSP_GET_USER_ACTIVITY_BY_DATE_RANGE @BeginDate VARCHAR(50), @EndDate VARCHAR(50)
AS
SELECT a.ActivityTime, a.ActType, u.UserName, a.StationName, a.SalesOrder, a.CustID, a.Data
FROM dbo.UserActivity a LEFT JOIN dbo.Users u ON u.UserID = a.UserID
WHERE DATEDIFF(day, @BeginDate, a.ActivityTime) >= 0 AND DATEDIFF(day, a.ActivityTime, @EndDate) >= 0
ORDER BY a.ActivityTime;
GO

-- @DataField arrives wrapped in % for LIKE.
CREATE PROCEDURE dbo.STSP_GET_USER_ACTIVITY_BY_DATAFIELD @DataField VARCHAR(100), @BeginDate VARCHAR(50), @EndDate VARCHAR(50)
AS
SELECT a.ActivityTime, a.ActType, u.UserName, a.StationName, a.SalesOrder, a.CustID, a.Data
FROM dbo.UserActivity a LEFT JOIN dbo.Users u ON u.UserID = a.UserID
WHERE a.Data LIKE @DataField AND DATEDIFF(day, @BeginDate, a.ActivityTime) >= 0 AND DATEDIFF(day, a.ActivityTime, @EndDate) >= 0
ORDER BY a.ActivityTime;
GO

-- Carts in process: those assigned to a shipment.
CREATE PROCEDURE dbo.STSP_GET_IN_PROCESS_CART_LIST
AS
SELECT CartID, ShipKey, Status, CreateDate FROM dbo.OoCart WHERE ShipKey IS NOT NULL ORDER BY CartID;
GO

-- Pick reports: per operator, how many times the report's pick activity was logged on the day of
-- @ActDate for orders of ship priority @ShPriority. Report type -> activity: entry PickOpenSO,
-- last edit PickPauseSO, date ordered PickCartAdd, date needed PickBackOrderPartialSO, date
-- released PickCancelSO, processing PickCartsVerified, WIP PickManualItem, released
-- PickBackOrderFullSO, finished PickCompleteSO.
CREATE PROCEDURE dbo.STSP_PICK_BY_ENTRY_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickOpenSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_LAST_EDIT_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickPauseSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_DTORDERED_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickCartAdd' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_DTNEEDED_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickBackOrderPartialSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_DTRELEASED_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickCancelSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_PROCESSING_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickCartsVerified' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_WIP_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickManualItem' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_RELEASED_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickBackOrderFullSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

CREATE PROCEDURE dbo.STSP_PICK_BY_FINISHED_REPORT @ShPriority INT, @ActDate DATETIME
AS
SELECT COUNT(*) AS [Count], @ActDate AS ActDate, u.UserName
FROM dbo.UserActivity a JOIN dbo.Users u ON u.UserID = a.UserID JOIN dbo.OoSalesOrder so ON so.TranNo = a.SalesOrder
WHERE a.ActType = 'PickCompleteSO' AND so.ShipPriority = @ShPriority AND DATEDIFF(day, a.ActivityTime, @ActDate) = 0
GROUP BY u.UserName;
GO

-- Open back-ordered orders and their days on back order as of @ActDate.
CREATE PROCEDURE dbo.STSP_DAYS_ON_BACKORDER_REPORT @ActDate DATETIME
AS
SELECT TranNo AS SalesOrder, BackOrderedDate, DATEDIFF(day, BackOrderedDate, @ActDate) AS DaysOnBackorder, CAST(Status AS VARCHAR(10)) AS Status
FROM dbo.OoSalesOrder WHERE BackOrdered = 1 AND COALESCE(Closed, 0) = 0 ORDER BY BackOrderedDate;
GO

-- Number of back-ordered lines per order.
CREATE PROCEDURE dbo.STSP_GET_BACKORDERS_PER_ORDER
AS
SELECT trannbr AS SalesOrder, COUNT(*) AS [Count] FROM dbo.aView_backOrder GROUP BY trannbr;
GO

-- Number of orders waiting for each item; the SalesOrder column carries the item id.
CREATE PROCEDURE dbo.STSP_GET_BACKORDERS_PER_ITEM
AS
SELECT ItemID AS SalesOrder, COUNT(*) AS [Count] FROM dbo.aView_backOrder GROUP BY ItemID;
GO

-- Nothing to seed: this file creates every table a new database needs.
CREATE PROCEDURE dbo.GT_InitNewDatabase
AS
RETURN 0;
GO
