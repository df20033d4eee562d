-- Sage500 database: the parts of the Sage 500 ERP the service reads (sales orders, lines, items,
-- customers, addresses, ship methods) and the shipment staging tables it writes. Only the
-- columns the service uses. Keys are set by the data's creator (Sage); no identities.
-- Status of tsoSalesOrder: 1 = open.

CREATE TABLE dbo.tsoSalesOrder (
    SOKey INT NOT NULL,
    TranNo VARCHAR(10) NOT NULL,
    TranDate DATETIME,
    TranCmnt VARCHAR(50),
    Status INT NOT NULL DEFAULT (1),
    CustKey INT,
    CustPONo VARCHAR(15),
    BillToAddrKey INT,
    DfltShipToAddrKey INT,
    DfltShipDate DATETIME,
    DfltShipPriority INT,
    DfltShipMethKey INT,
    UpdateCounter INT NOT NULL DEFAULT (0),
    UpdateDate DATETIME,
    UpdateUserID VARCHAR(30),
    UserFld4 VARCHAR(15)
)
GO

CREATE TABLE dbo.tsoSOLine (
    SOLineKey INT NOT NULL,
    SOKey INT NOT NULL,
    SOLineNo INT,
    ItemKey INT,
    Description VARCHAR(40),
    ExtCmnt VARCHAR(255),
    UnitMeasKey INT,
    CustItemNo VARCHAR(30),
    CustItemDesc VARCHAR(40)
)
GO

-- Quantities of a line (one distribution per line here).
CREATE TABLE dbo.tsoSOLineDist (
    SOLineDistKey INT NOT NULL,
    SOLineKey INT NOT NULL,
    QtyOrd DECIMAL(18,4) NOT NULL DEFAULT (0),
    QtyShip DECIMAL(18,4) NOT NULL DEFAULT (0),
    QtyOnBO DECIMAL(18,4) NOT NULL DEFAULT (0),
    QtyOpenToShip DECIMAL(18,4) NOT NULL DEFAULT (0),
    ShipMethKey INT
)
GO

CREATE TABLE dbo.timItem (
    ItemKey INT NOT NULL,
    ItemID VARCHAR(30) NOT NULL,
    Description VARCHAR(40)
)
GO

CREATE TABLE dbo.timItemUnitOfMeas (
    ItemKey INT NOT NULL,
    TargetUnitMeasKey INT NOT NULL,
    UPC VARCHAR(30)
)
GO

CREATE TABLE dbo.tciUnitMeasure (
    UnitMeasKey INT NOT NULL,
    UnitMeasID VARCHAR(6) NOT NULL
)
GO

CREATE TABLE dbo.tarCustomer (
    CustKey INT NOT NULL,
    CustID VARCHAR(12) NOT NULL,
    CustName VARCHAR(40)
)
GO

CREATE TABLE dbo.ShipMethod (
    ShipMethKey INT NOT NULL,
    ShipMethID VARCHAR(15) NOT NULL
)
GO

CREATE TABLE dbo.SageAddress (
    AddrKey INT NOT NULL,
    AddrName VARCHAR(40),
    AddrLine1 VARCHAR(40),
    AddrLine2 VARCHAR(40),
    AddrLine3 VARCHAR(40),
    AddrLine4 VARCHAR(40),
    AddrLine5 VARCHAR(40),
    City VARCHAR(20),
    StateID VARCHAR(3),
    PostalCode VARCHAR(10),
    CountryID VARCHAR(3),
    IsResidential BIT
)
GO

-- Customer list and quote e-mail, as the control panel's customer lookup reads it on this database.
CREATE TABLE dbo.AR_Customer (
    CustID VARCHAR(12) NOT NULL,
    CustName VARCHAR(40),
    U_QUOTE_EMAIL VARCHAR(250)
)
GO

-- Shipment staging: one session row (made by GT_CheckOrderLock) that PostShipment updates, then
-- the shipment, its lines and its carton, all under the same SessionKey.
CREATE TABLE dbo.SageShipment (
    SessionKey INT NOT NULL,
    PostShipments INT,
    InvoiceDate DATETIME,
    PostDate DATETIME,
    ShipDate DATETIME,
    GLPostingComment VARCHAR(50),
    DistInsufQtyNonTrackNoBin INT,
    PickProcessType INT,
    RefShipmentNo VARCHAR(30),
    ERPCompanyID VARCHAR(3),
    Warehouse VARCHAR(6),
    PackingSlipNo VARCHAR(30),
    BOL VARCHAR(30),
    ShipMethod VARCHAR(15)
)
GO

CREATE TABLE dbo.SageShipmentLine (
    SessionKey INT NOT NULL,
    RefShipmentNo VARCHAR(30) NOT NULL,
    RefShipmentLine VARCHAR(30) NOT NULL,
    ERPCompanyID VARCHAR(3),
    SONumber VARCHAR(19),
    SOLineNumber INT,
    Item VARCHAR(30),
    Kit INT,
    KitItem VARCHAR(30),
    QtyShipped FLOAT
)
GO

CREATE TABLE dbo.SageShipmentCarton (
    SessionKey INT NOT NULL,
    RefShipmentNo VARCHAR(30) NOT NULL,
    RefPackageNo VARCHAR(30),
    CartonID VARCHAR(15),
    TotalPackages INT,
    FreightClassID VARCHAR(15),
    ShipWeight FLOAT,
    ShipTrackNo VARCHAR(30),
    ERPCompanyID VARCHAR(3)
)
GO

-- Opens a staging session: @Return gets the new SessionKey; the result set is 0 when it worked.
CREATE PROCEDURE dbo.GT_CheckOrderLock @SessionId VARCHAR(30), @Return INT OUTPUT
AS
SET @Return = (SELECT COALESCE(MAX(SessionKey), 0) + 1 FROM dbo.SageShipment);
INSERT INTO dbo.SageShipment (SessionKey, GLPostingComment) VALUES (@Return, @SessionId);
SELECT 0;
RETURN 0;
GO

-- Checks a staging session before posting: @Return is its number of SageShipment rows, 1 = session
-- open, 2 = shipment staged, 0 = no such session.
CREATE PROCEDURE dbo.GT_ObtainOrderLock @OrderId INT, @SessionId VARCHAR(30), @Return INT OUTPUT
AS
SET @Return = (SELECT COUNT(*) FROM dbo.SageShipment WHERE SessionKey = @OrderId);
SELECT @Return;
RETURN 0;
GO
