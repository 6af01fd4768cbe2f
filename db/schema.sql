-- GalsaRia database for MariaDB (lower_case_table_names=1, sql_mode empty).
-- Codes and dates are kept as the text the code writes.

-- Settings and log (UserLog.vb, SysConf.vb)
CREATE TABLE UserLog (
  Seq INT AUTO_INCREMENT PRIMARY KEY,
  UserID VARCHAR(50), LogDate VARCHAR(10), LogTime VARCHAR(8),
  MainMenu VARCHAR(100), TaskID VARCHAR(50), ScreenName VARCHAR(100),
  ChangeData TEXT, CmdText TEXT,
  Viewed SMALLINT DEFAULT 0, Created SMALLINT DEFAULT 0, Modified SMALLINT DEFAULT 0,
  Deleted SMALLINT DEFAULT 0, Approved SMALLINT DEFAULT 0, Status VARCHAR(1)
);

CREATE TABLE SystemConf (
  Seq INT NOT NULL, PropertyName VARCHAR(100) NOT NULL,
  Value1 VARCHAR(255), Value2 VARCHAR(255), Value3 VARCHAR(255),
  PRIMARY KEY (Seq, PropertyName)
);

-- Master data i4a (Province.vb, Amphur.vb, Region.vb, Area.vb, ProductClass.vb, Category.vb, Unit.vb, UnitOfItem.vb)
CREATE TABLE Province (
  ProvCode VARCHAR(20) NOT NULL PRIMARY KEY,
  ProvDesc VARCHAR(100), AreaCode VARCHAR(20)
);

-- DeleteAmphur(code) removes the code "in any province"; EditAmphur_Import keys on both.
CREATE TABLE Amphur (
  AmphurCode VARCHAR(20) NOT NULL, ProvCode VARCHAR(20) NOT NULL,
  AmphurDesc VARCHAR(100),
  PRIMARY KEY (AmphurCode, ProvCode)
);

CREATE TABLE Region (
  RegionCode VARCHAR(20) NOT NULL PRIMARY KEY,
  RegionDesc VARCHAR(100), CompanyID VARCHAR(20) DEFAULT ''
);

-- AddArea omits CompanyID, which EditArea then matches on.
CREATE TABLE Area (
  AreaCode VARCHAR(20) NOT NULL PRIMARY KEY,
  AreaDesc VARCHAR(100), RegionCode VARCHAR(20) DEFAULT '', CompanyID VARCHAR(20) DEFAULT ''
);

CREATE TABLE Class (
  ClassCode VARCHAR(20) NOT NULL PRIMARY KEY,
  ClassName VARCHAR(100)
);

CREATE TABLE Category (
  CategoryCode VARCHAR(20) NOT NULL PRIMARY KEY,
  CategoryName VARCHAR(100), ClassCode VARCHAR(20)
);

CREATE TABLE ProductGroup (
  GroupCode VARCHAR(20) NOT NULL PRIMARY KEY
);

CREATE TABLE Unit (
  UnitCode VARCHAR(20) NOT NULL PRIMARY KEY,
  UnitName VARCHAR(100)
);

-- UnitStatus stays NULL when AddUnit omits it (Product.vb reads "UnitStatus = '2' OR UnitStatus IS NULL").
CREATE TABLE UnitOfItem (
  ItemCode VARCHAR(30) NOT NULL, UnitCode VARCHAR(20) NOT NULL,
  UnitFactor DOUBLE DEFAULT 0, UnitPrice DOUBLE DEFAULT 0, UnitCost DOUBLE DEFAULT 0,
  Barcode VARCHAR(50), UnitStatus VARCHAR(10),
  PRIMARY KEY (ItemCode, UnitCode)
);

-- Customers (Customer*.vb, CustomerAddress.vb, DummyCustomer.vb, Outstanding.vb)
CREATE TABLE Customer (
  CustNo VARCHAR(20) NOT NULL PRIMARY KEY,
  CustName VARCHAR(100), GroupCode VARCHAR(20), ShopTypeCode VARCHAR(20), RouteNo VARCHAR(20),
  Contact1 VARCHAR(100), Contact2 VARCHAR(100), Addr1 VARCHAR(255), Addr2 VARCHAR(255),
  Postcode VARCHAR(10), Tumbol VARCHAR(100), AmphurCode VARCHAR(20), ProvCode VARCHAR(20),
  Phone VARCHAR(50), Email VARCHAR(100), Status VARCHAR(10), PayType VARCHAR(10),
  Term SMALLINT DEFAULT 0, `Limit` DOUBLE DEFAULT 0, Balance DOUBLE DEFAULT 0,
  AvgSale DOUBLE DEFAULT 0, AvgItem SMALLINT DEFAULT 0, OneTime SMALLINT DEFAULT 0,
  Latitude VARCHAR(30), Longtitude VARCHAR(30), OnhandPoint DOUBLE DEFAULT 0, TotalSalesAmt DOUBLE DEFAULT 0,
  BusinessType VARCHAR(50), Value1 VARCHAR(100), Value2 VARCHAR(100), Value3 VARCHAR(100),
  AreaCode VARCHAR(20), RegionCode VARCHAR(20), PriceListNo VARCHAR(20), TemporaryBill SMALLINT DEFAULT 0,
  CompanyID VARCHAR(20), BranchCode VARCHAR(20), TaxID VARCHAR(20), TaxBranchID VARCHAR(20),
  Exported SMALLINT, ExportedDate DATETIME
);

CREATE TABLE CustomerAddress (
  CustNo VARCHAR(20) NOT NULL, BranchNo VARCHAR(20) NOT NULL, BranchName VARCHAR(100),
  Addr1 VARCHAR(255), Addr2 VARCHAR(255), Addr3 VARCHAR(255), Tumbol VARCHAR(100),
  AmphurCode VARCHAR(20), ProvCode VARCHAR(20), Postcode VARCHAR(10), Phone VARCHAR(50),
  Latitude VARCHAR(30), Longtitude VARCHAR(30),
  PRIMARY KEY (CustNo, BranchNo)
);

CREATE TABLE CustomerPromotion (
  CustNo VARCHAR(20) NOT NULL, DiscSeq VARCHAR(20), PriceListNo VARCHAR(20),
  DiscPromByItem1 VARCHAR(20), DiscPromByItem2 VARCHAR(20), DiscPromByItem3 VARCHAR(20),
  DiscPromByGroup1 VARCHAR(20), DiscPromByGroup2 VARCHAR(20), DiscPromByGroup3 VARCHAR(20),
  FreeItemPromByItem1 VARCHAR(20), FreeItemPromByItem2 VARCHAR(20), FreeItemPromByItem3 VARCHAR(20),
  FreeItemPromByGroup1 VARCHAR(20), FreeItemPromByGroup2 VARCHAR(20), FreeItemPromByGroup3 VARCHAR(20),
  DirectShipPromByItem1 VARCHAR(20), DirectShipPromByItem2 VARCHAR(20), DirectShipPromByItem3 VARCHAR(20),
  DirectShipPromByGroup1 VARCHAR(20), DirectShipPromByGroup2 VARCHAR(20), DirectShipPromByGroup3 VARCHAR(20),
  KEY (CustNo)
);

CREATE TABLE CustPromotion (
  CustNo VARCHAR(20) NOT NULL, PromType VARCHAR(20) NOT NULL, PromNo VARCHAR(20) NOT NULL,
  CreatedDate VARCHAR(10), CreatedTime VARCHAR(8), Priority SMALLINT DEFAULT 0,
  PRIMARY KEY (CustNo, PromType, PromNo)
);

CREATE TABLE PromHeader (
  PromType VARCHAR(20) NOT NULL, PromNo VARCHAR(20) NOT NULL, PromDesc VARCHAR(255),
  Ordering INT DEFAULT 0, Alway SMALLINT DEFAULT 0, StartDate VARCHAR(10), EndDate VARCHAR(10),
  Approved SMALLINT DEFAULT 0,
  PRIMARY KEY (PromType, PromNo)
);

CREATE TABLE CustomerAttribute (
  CustNo VARCHAR(20) NOT NULL, TableCode VARCHAR(20) NOT NULL, DataCode VARCHAR(20),
  PRIMARY KEY (CustNo, TableCode)
);

CREATE TABLE CustomerComboSet (
  CustNo VARCHAR(20) NOT NULL, CSetNo VARCHAR(20) NOT NULL, CreatedDateTime DATETIME,
  PRIMARY KEY (CustNo, CSetNo)
);

CREATE TABLE CustOneTime (
  SalesNo VARCHAR(20) NOT NULL, DocNo VARCHAR(30) NOT NULL, CustName VARCHAR(100),
  Addr1 VARCHAR(255), Addr2 VARCHAR(255), Tumbol VARCHAR(100), AmphurCode VARCHAR(20),
  ProvCode VARCHAR(20), Postcode VARCHAR(10), Tel VARCHAR(50), CompanyID VARCHAR(20),
  BranchCode VARCHAR(20), Latitude VARCHAR(30), Longitude VARCHAR(30), NewOneTime SMALLINT DEFAULT 0,
  ShopTypeCode VARCHAR(20), TripGroupCode VARCHAR(20), Export SMALLINT DEFAULT 0,
  TaxID VARCHAR(20), TaxBranchID VARCHAR(20),
  last_modified TIMESTAMP DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (SalesNo, DocNo)
);

CREATE TABLE CustomerRoute (
  CustNo VARCHAR(20) NOT NULL, RouteNo VARCHAR(20) NOT NULL,
  PRIMARY KEY (CustNo, RouteNo)
);

CREATE TABLE RouteInfo (
  RouteNo VARCHAR(20), SalesNo VARCHAR(20)
);

CREATE TABLE CustomerPurchase (
  CustNo VARCHAR(20), PeriodID VARCHAR(20)
);

CREATE TABLE Outstanding (
  CustNo VARCHAR(20) NOT NULL, InvNumber VARCHAR(30) NOT NULL, InvDate VARCHAR(10),
  Balance DOUBLE DEFAULT 0, PayTotal DOUBLE DEFAULT 0, Completely SMALLINT DEFAULT 0,
  TransferAmt DOUBLE DEFAULT 0, CompanyID VARCHAR(20), BranchCode VARCHAR(20),
  last_modified TIMESTAMP DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (CustNo, InvNumber)
);

-- Payments, money transfers, AR documents and van stock (PaymentHeader.vb, PaymentDetail.vb, Payment.vb, StockOnVan.vb; ARHeader/ARDetail/TransMoney* also Transac*.vb)
CREATE TABLE PaymentHeader (
  PaymentNo VARCHAR(30) NOT NULL PRIMARY KEY,
  PaymentDate VARCHAR(10), SalesNo VARCHAR(20), CustNo VARCHAR(30),
  TotalCash DOUBLE DEFAULT 0, TotalCheq DOUBLE DEFAULT 0, TotalDraff DOUBLE DEFAULT 0,
  TotalTransfer DOUBLE DEFAULT 0, TotalCoupon DOUBLE DEFAULT 0, TotalDiscNote DOUBLE DEFAULT 0,
  TotalOther DOUBLE DEFAULT 0, TotalDisc DOUBLE DEFAULT 0,
  PaymentStatus VARCHAR(1), PaymentCode VARCHAR(20), BranchCode VARCHAR(20),
  Latitude VARCHAR(30), Longitude VARCHAR(30),
  Export SMALLINT DEFAULT 0, ExportedDate DATETIME NULL,
  Document_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);

CREATE TABLE PaymentDetail (
  PaymentNo VARCHAR(30) NOT NULL, InvNo VARCHAR(30) NOT NULL, PaymentType VARCHAR(5) NOT NULL,
  PaymentAmt DOUBLE DEFAULT 0, CheqNo VARCHAR(30), CheqDate VARCHAR(10), BankCode VARCHAR(20),
  PayInBank VARCHAR(20),
  PRIMARY KEY (PaymentNo, InvNo, PaymentType)
);

CREATE TABLE Payment (
  SalesNo VARCHAR(20), CustNo VARCHAR(30), InvNumber VARCHAR(30), InvDate VARCHAR(10),
  PayDate VARCHAR(10), PayType VARCHAR(5),
  CheqNo VARCHAR(30), CheqDate VARCHAR(10), CheqAmt DOUBLE DEFAULT 0,
  BankCode VARCHAR(20), BranchCode VARCHAR(20),
  PayAmt DOUBLE DEFAULT 0, PayDisc DOUBLE DEFAULT 0, PayNet DOUBLE DEFAULT 0,
  PayStatus VARCHAR(1), Pass SMALLINT DEFAULT 0,
  Export SMALLINT DEFAULT 0,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);

CREATE TABLE TransMoneyHeader (
  DocNo VARCHAR(30) NOT NULL PRIMARY KEY,
  DocDate VARCHAR(10), DocTime VARCHAR(8), SalesNo VARCHAR(20),
  TransferNo VARCHAR(30), TransferDate VARCHAR(10), BankCode VARCHAR(20), PaymentCode VARCHAR(20),
  NetTotal DOUBLE DEFAULT 0, TransferTotal DOUBLE DEFAULT 0,
  DocStatus VARCHAR(1), Note VARCHAR(255),
  Export SMALLINT DEFAULT 0, ExportedDate DATETIME NULL,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);

CREATE TABLE TransMoneyDetail (
  DocNo VARCHAR(30) NOT NULL, Seq INT NOT NULL,
  InvNo VARCHAR(30), InvDate VARCHAR(10), NetAmt DOUBLE DEFAULT 0, TransferAmt DOUBLE DEFAULT 0,
  PRIMARY KEY (DocNo, Seq)
);

CREATE TABLE ARHeader (
  DocNo VARCHAR(30) NOT NULL, TransacType VARCHAR(5) NOT NULL,
  DocDate VARCHAR(10), DocTime VARCHAR(8), ShipDate VARCHAR(10),
  SalesNo VARCHAR(20), CustNo VARCHAR(30), RefNo VARCHAR(30), RefDate VARCHAR(10), VatType VARCHAR(5),
  TotalBeforeDisc DOUBLE DEFAULT 0, CustDisc DOUBLE DEFAULT 0, ShopTypeDisc DOUBLE DEFAULT 0,
  TotalAfterDisc DOUBLE DEFAULT 0, VatTotal DOUBLE DEFAULT 0, NetTotal DOUBLE DEFAULT 0,
  DocStatus VARCHAR(1), OrderType VARCHAR(5), DocCode VARCHAR(20),
  PRIMARY KEY (DocNo, TransacType)
);

CREATE TABLE ARDetail (
  DocNo VARCHAR(30) NOT NULL, TransacType VARCHAR(5) NOT NULL, Seq SMALLINT NOT NULL,
  ItemCode VARCHAR(30) NOT NULL, IsFree SMALLINT NOT NULL DEFAULT 0,
  PackSize SMALLINT DEFAULT 1, Qty INT DEFAULT 0, UnitCode VARCHAR(10), UnitFactor DOUBLE DEFAULT 1,
  Price DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0, ItemDisc DOUBLE DEFAULT 0,
  AvgGroupDisc DOUBLE DEFAULT 0, AvgCustDisc DOUBLE DEFAULT 0, AvgShopTypeDisc DOUBLE DEFAULT 0,
  NetAmount DOUBLE DEFAULT 0, VatAmount DOUBLE DEFAULT 0,
  PRIMARY KEY (DocNo, TransacType, Seq, ItemCode, IsFree)
);

CREATE TABLE StockOnVan (
  VanNo VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL,
  PackSize SMALLINT DEFAULT 1, OnhandQty INT DEFAULT 0, OnhandAmt DOUBLE DEFAULT 0,
  BFQty INT DEFAULT 0, BFAmt DOUBLE DEFAULT 0, NetCost DOUBLE DEFAULT 0,
  MinStock INT DEFAULT 0, MaxStock INT DEFAULT 0, DamageQty INT DEFAULT 0,
  PRIMARY KEY (VanNo, ItemCode)
);
