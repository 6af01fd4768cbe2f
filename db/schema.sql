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

-- Master data (Province.vb, Amphur.vb, Region.vb, Area.vb, ProductClass.vb, Category.vb, Unit.vb, UnitOfItem.vb)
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
  CustNo VARCHAR(20), PeriodID VARCHAR(20), NetTotal DOUBLE DEFAULT 0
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

-- Sales documents (Transac*.vb)
CREATE TABLE Transac_Header (
  DocNo VARCHAR(30) NOT NULL, TransacType VARCHAR(2) NOT NULL,
  DocDate VARCHAR(10), DocTime VARCHAR(8), ShipDate VARCHAR(10),
  SalesNo VARCHAR(20), VanNo VARCHAR(20), FromVanNo VARCHAR(20), CustNo VARCHAR(20),
  RefNo VARCHAR(30), RefDate VARCHAR(10), RefInvNo VARCHAR(30), RefInvDate VARCHAR(10),
  PriceListNo VARCHAR(20), VatType VARCHAR(2), VisitDate VARCHAR(10),
  TotalBeforeDisc DOUBLE DEFAULT 0, CustDisc DOUBLE DEFAULT 0, ShopTypeDisc DOUBLE DEFAULT 0,
  DiscPer DOUBLE DEFAULT 0, DiscPerAmt DOUBLE DEFAULT 0, DiscBaht DOUBLE DEFAULT 0,
  TotalAfterDisc DOUBLE DEFAULT 0, VatTotal DOUBLE DEFAULT 0, NetTotal DOUBLE DEFAULT 0,
  TotalCoupon DOUBLE DEFAULT 0, TotalUseDisc DOUBLE DEFAULT 0, TotalPoint DOUBLE DEFAULT 0,
  DocStatus VARCHAR(1), Note VARCHAR(255),
  OverCredit SMALLINT DEFAULT 0, CreditLimit DOUBLE DEFAULT 0, CreditBalance DOUBLE DEFAULT 0,
  SumNetTotal DOUBLE DEFAULT 0, OverCreditAmt DOUBLE DEFAULT 0,
  Latitude VARCHAR(30), Longtitude VARCHAR(30), SatelliteTime VARCHAR(30), ShipAddr VARCHAR(255),
  OrderType VARCHAR(10), UpdateStk SMALLINT DEFAULT 0, Date1 VARCHAR(10), Date2 VARCHAR(10),
  OneDay SMALLINT DEFAULT 0, DirectShip SMALLINT DEFAULT 0, BranchNo VARCHAR(20),
  TotalRequisVolume DOUBLE DEFAULT 0, TotalCurrentStockVolume DOUBLE DEFAULT 0, TotalVolume DOUBLE DEFAULT 0,
  TotalRequisWeight DOUBLE DEFAULT 0, TotalCurrentStockWeight DOUBLE DEFAULT 0, GrandTotalWeight DOUBLE DEFAULT 0,
  CompanyID VARCHAR(20), BranchCode VARCHAR(20), Flag1 VARCHAR(10),
  Approved SMALLINT DEFAULT 0, Export SMALLINT DEFAULT 0, EndPeriod SMALLINT DEFAULT 0, EndDaily SMALLINT DEFAULT 0,
  UniversalDateTime VARCHAR(30), TimeZone VARCHAR(10),
  CreatedDate DATETIME, ModifiedDate DATETIME, ApprovedDate DATETIME, UpdateStkDate DATETIME,
  CanceledDate DATETIME, ExportedDate DATETIME, ImportedDate DATETIME, Document_Modified DATETIME,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (DocNo, TransacType)
);

CREATE TABLE Transac_Detail (
  DocNo VARCHAR(30) NOT NULL, TransacType VARCHAR(2) NOT NULL, Seq SMALLINT NOT NULL,
  ItemCode VARCHAR(30) NOT NULL, IsFree SMALLINT NOT NULL DEFAULT 0,
  PackSize INT DEFAULT 0, Qty INT DEFAULT 0, UnitCode VARCHAR(20), UnitFactor DOUBLE DEFAULT 1,
  RefQty INT DEFAULT 0, RefUnitCode VARCHAR(20), RefUnitFactor DOUBLE DEFAULT 0,
  Cost DOUBLE DEFAULT 0, Price DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0,
  ItemDisc DOUBLE DEFAULT 0, DiscLevel1 DOUBLE DEFAULT 0, DiscLevel2 DOUBLE DEFAULT 0, DiscLevel3 DOUBLE DEFAULT 0,
  ItemDiscPerAmt DOUBLE DEFAULT 0, ItemDiscBaht DOUBLE DEFAULT 0,
  GroupDiscLevel1 DOUBLE DEFAULT 0, GroupDiscLevel2 DOUBLE DEFAULT 0, GroupDiscLevel3 DOUBLE DEFAULT 0,
  GroupDiscPerAmt DOUBLE DEFAULT 0, GroupDiscBaht DOUBLE DEFAULT 0,
  AvgGroupDisc DOUBLE DEFAULT 0, AvgCustDisc DOUBLE DEFAULT 0, AvgShopTypeDisc DOUBLE DEFAULT 0,
  AvgDiscPer DOUBLE DEFAULT 0, AvgDiscBaht DOUBLE DEFAULT 0, AvgDiscCoupon DOUBLE DEFAULT 0, AvgDiscProm DOUBLE DEFAULT 0,
  NetAmount DOUBLE DEFAULT 0, VatAmount DOUBLE DEFAULT 0,
  FreeBy VARCHAR(30), RTypeCode VARCHAR(10), InvNumber VARCHAR(30), InvDate VARCHAR(10),
  FlagFree VARCHAR(10), FreeByPromType VARCHAR(10), FreeByPromNo VARCHAR(30), FreeByPromCode VARCHAR(30),
  FreeByStepNo SMALLINT DEFAULT 0, GLAccount VARCHAR(30), OrderType VARCHAR(10),
  ItemPoint DOUBLE DEFAULT 0, GroupPoint DOUBLE DEFAULT 0,
  PointByPromType VARCHAR(10), PointByPromNo VARCHAR(30), PointByPromCode VARCHAR(30),
  FreeItemDisc DOUBLE DEFAULT 0, FreeDiscLevel1 DOUBLE DEFAULT 0, FreeDiscLevel2 DOUBLE DEFAULT 0,
  FreeDiscLevel3 DOUBLE DEFAULT 0, FreeItemDiscPerAmt DOUBLE DEFAULT 0, FreeItemDiscBaht DOUBLE DEFAULT 0,
  FreeAvgGroupDisc DOUBLE DEFAULT 0, FreeGroupDiscLevel1 DOUBLE DEFAULT 0, FreeGroupDiscLevel2 DOUBLE DEFAULT 0,
  FreeGroupDiscLevel3 DOUBLE DEFAULT 0, FreeGroupDiscPerAmt DOUBLE DEFAULT 0, FreeGroupDiscBaht DOUBLE DEFAULT 0,
  BudgetCode VARCHAR(30), AccountCode VARCHAR(30), SubAccountCode VARCHAR(30), CostCenterCode VARCHAR(30),
  Selected SMALLINT DEFAULT 0, TranNote VARCHAR(255), WhsCode VARCHAR(20),
  KeyInQty INT DEFAULT 0, SuggestQty DOUBLE DEFAULT 0, AdjIncrease SMALLINT DEFAULT 0,
  RequisVolume DOUBLE DEFAULT 0, CurrentStock VARCHAR(20), CurrentStockVolume DOUBLE DEFAULT 0, TotalVolume DOUBLE DEFAULT 0,
  RequisWeight DOUBLE DEFAULT 0, CurrentStockWeight DOUBLE DEFAULT 0, TotalWeight DOUBLE DEFAULT 0,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (DocNo, TransacType, Seq, ItemCode, IsFree)
);

CREATE TABLE Transac_Detail_Coupon (
  DocNo VARCHAR(30) NOT NULL, TransacType VARCHAR(2) NOT NULL, Seq INT NOT NULL,
  CouponCode VARCHAR(30), CouponQty INT DEFAULT 0, Value DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0,
  OrderType VARCHAR(10),
  PRIMARY KEY (DocNo, TransacType, Seq)
);

CREATE TABLE OrderHeader (
  OrderNo VARCHAR(30) NOT NULL PRIMARY KEY,
  OrderDate VARCHAR(10), OrderTime VARCHAR(8), ShipDate VARCHAR(10),
  SalesNo VARCHAR(20), VanNo VARCHAR(20), CustNo VARCHAR(20), PONo VARCHAR(30),
  PriceListNo VARCHAR(20), VatType VARCHAR(2), VDate VARCHAR(10),
  TotalBeforeDisc DOUBLE DEFAULT 0, CustDisc DOUBLE DEFAULT 0, ShopTypeDisc DOUBLE DEFAULT 0,
  DiscPer DOUBLE DEFAULT 0, DiscPerAmt DOUBLE DEFAULT 0, DiscBaht DOUBLE DEFAULT 0,
  TotalAfterDisc DOUBLE DEFAULT 0, VatTotal DOUBLE DEFAULT 0, NetTotal DOUBLE DEFAULT 0,
  TotalCoupon DOUBLE DEFAULT 0, TotalUseDisc DOUBLE DEFAULT 0,
  OrderStatus VARCHAR(1), Note VARCHAR(255),
  OverCredit SMALLINT DEFAULT 0, CreditLimit DOUBLE DEFAULT 0, CreditBalance DOUBLE DEFAULT 0,
  SumNetTotal DOUBLE DEFAULT 0, OverCreditAmt DOUBLE DEFAULT 0,
  Latitude VARCHAR(30), Longtitude VARCHAR(30), SatelliteTime VARCHAR(30), ShipAddr VARCHAR(255),
  OrderType VARCHAR(10), CompanyID VARCHAR(20), BranchCode VARCHAR(20), Export SMALLINT DEFAULT 0,
  last_modified TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);

CREATE TABLE OrderDetail (
  OrderNo VARCHAR(30) NOT NULL, Seq INT NOT NULL, ItemCode VARCHAR(30), IsFree SMALLINT DEFAULT 0,
  PackSize INT DEFAULT 0, OrderQty INT DEFAULT 0, TransferQty INT NULL,
  UnitCode VARCHAR(20), UnitFactor DOUBLE DEFAULT 1,
  Cost DOUBLE DEFAULT 0, Price DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0,
  ItemDisc DOUBLE DEFAULT 0, DiscLevel1 DOUBLE DEFAULT 0, DiscLevel2 DOUBLE DEFAULT 0, DiscLevel3 DOUBLE DEFAULT 0,
  ItemDiscPerAmt DOUBLE DEFAULT 0, ItemDiscBaht DOUBLE DEFAULT 0,
  GroupDiscLevel1 DOUBLE DEFAULT 0, GroupDiscLevel2 DOUBLE DEFAULT 0, GroupDiscLevel3 DOUBLE DEFAULT 0,
  GroupDiscPerAmt DOUBLE DEFAULT 0, GroupDiscBaht DOUBLE DEFAULT 0,
  AvgGroupDisc DOUBLE DEFAULT 0, AvgCustDisc DOUBLE DEFAULT 0, AvgShopTypeDisc DOUBLE DEFAULT 0,
  AvgDiscPer DOUBLE DEFAULT 0, AvgDiscBaht DOUBLE DEFAULT 0, NetAmount DOUBLE DEFAULT 0, VatAmount DOUBLE DEFAULT 0,
  FreeBy VARCHAR(30), FlagFree VARCHAR(10), FreeByPromType VARCHAR(10), FreeByPromNo VARCHAR(30),
  FreeByPromCode VARCHAR(30), GLAccount VARCHAR(30), Selected SMALLINT DEFAULT 0, WhsCode VARCHAR(20),
  PRIMARY KEY (OrderNo, Seq)
);

CREATE TABLE OrderDetailCoupon (
  OrderNo VARCHAR(30) NOT NULL, Seq INT NOT NULL,
  CouponCode VARCHAR(30), CouponQty INT DEFAULT 0, Value DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0,
  OrderType VARCHAR(10),
  PRIMARY KEY (OrderNo, Seq)
);

CREATE TABLE RefundHeader (
  RefundNo VARCHAR(30) NOT NULL PRIMARY KEY, RefundDate VARCHAR(10),
  SalesNo VARCHAR(20), CustNo VARCHAR(20), VanNo VARCHAR(20), InvNumber VARCHAR(30),
  TotalAmount DOUBLE DEFAULT 0, VatTotal DOUBLE DEFAULT 0, NetTotal DOUBLE DEFAULT 0,
  RefundStatus VARCHAR(1), VatType VARCHAR(2), Latitude VARCHAR(30), Longitude VARCHAR(30),
  BranchCode VARCHAR(20), Export SMALLINT DEFAULT 0, Document_Modified DATETIME
);

CREATE TABLE RefundDetail (
  RefundNo VARCHAR(30) NOT NULL, Seq INT NOT NULL, ItemCode VARCHAR(30), RTypeCode VARCHAR(10),
  PackSize INT DEFAULT 0, RefundQty INT DEFAULT 0, ReturnedQty INT NULL,
  UnitCode VARCHAR(20), UnitFactor DOUBLE DEFAULT 1, Price DOUBLE DEFAULT 0, Amount DOUBLE DEFAULT 0,
  AvgDiscPerAmt DOUBLE DEFAULT 0, AvgDiscBaht DOUBLE DEFAULT 0, VatAmount DOUBLE DEFAULT 0, NetAmount DOUBLE DEFAULT 0,
  PRIMARY KEY (RefundNo, Seq)
);

CREATE TABLE RefundType (
  RTypeCode VARCHAR(10) NOT NULL PRIMARY KEY, RTypeDesc VARCHAR(100), IsIncrement SMALLINT DEFAULT 0
);

CREATE TABLE CustStockHeader (
  CountNo VARCHAR(30) NOT NULL PRIMARY KEY, SalesNo VARCHAR(20), CustNo VARCHAR(20), CountDate VARCHAR(10)
);

CREATE TABLE CustStockDetail (
  CountNo VARCHAR(30) NOT NULL, ItemCode VARCHAR(30) NOT NULL, Qty INT DEFAULT 0
);

CREATE TABLE Supplier (
  SuppCode VARCHAR(20) NOT NULL PRIMARY KEY
);

-- SmartGenerate call card (001_SmartGenerateDATAEndPeriod/src/GenerateData.vb)
CREATE TABLE OrderHistory (
  CustNo VARCHAR(50), SalesNo VARCHAR(50), DocDate VARCHAR(10),
  ItemCode VARCHAR(50), UnitCode VARCHAR(50),
  OrderQty DOUBLE, StockQty DOUBLE,
  KEY (CustNo, DocDate, ItemCode)
);

CREATE TABLE OrderHistory_del (
  CustNo VARCHAR(50), SalesNo VARCHAR(50), DocDate VARCHAR(10),
  ItemCode VARCHAR(50), UnitCode VARCHAR(50),
  OrderQty DOUBLE, StockQty DOUBLE
);

-- Settings, staff and users (SysConf.vb, Sales.vb, UserAccount.vb, GroupAccount.vb, mdlFunction.vb)
CREATE TABLE SysConf (
  VATTYPE VARCHAR(10), TaxRate DOUBLE DEFAULT 0, SaftyFactor DOUBLE DEFAULT 0, Password VARCHAR(50),
  TargetType VARCHAR(10), PromBy VARCHAR(10),
  DiscPromByItem1 VARCHAR(20), DiscPromByItem2 VARCHAR(20), DiscPromByItem3 VARCHAR(20),
  DiscPromByGroup1 VARCHAR(20), DiscPromByGroup2 VARCHAR(20), DiscPromByGroup3 VARCHAR(20),
  FreeItemPromByItem1 VARCHAR(20), FreeItemPromByItem2 VARCHAR(20), FreeItemPromByItem3 VARCHAR(20),
  FreeItemPromByGroup1 VARCHAR(20), FreeItemPromByGroup2 VARCHAR(20), FreeItemPromByGroup3 VARCHAR(20),
  DirectShipPromByItem1 VARCHAR(20), DirectShipPromByItem2 VARCHAR(20), DirectShipPromByItem3 VARCHAR(20),
  DirectShipPromByGroup1 VARCHAR(20), DirectShipPromByGroup2 VARCHAR(20), DirectShipPromByGroup3 VARCHAR(20),
  NumOrder SMALLINT DEFAULT 0, IsHeadOffice SMALLINT DEFAULT 0
);

CREATE TABLE Position (
  PositionCode VARCHAR(20) PRIMARY KEY, PositionName VARCHAR(100), PositionLevel VARCHAR(2)
);

CREATE TABLE Company (CompanyID VARCHAR(20) PRIMARY KEY);

CREATE TABLE Branch (
  BranchCode VARCHAR(20) PRIMARY KEY, BranchName VARCHAR(100), CompanyID VARCHAR(20)
);

CREATE TABLE Van (
  VanNo VARCHAR(20) PRIMARY KEY, VanDesc VARCHAR(100), CarLicense VARCHAR(50), CompanyID VARCHAR(20),
  Volume DOUBLE DEFAULT 0, BranchCode VARCHAR(20), PrefixCode VARCHAR(10),
  IsWarehouse SMALLINT DEFAULT 0, WHCode VARCHAR(20)
);

CREATE TABLE Sales (
  SalesNo VARCHAR(20) PRIMARY KEY, SalesName VARCHAR(100), Passwd VARCHAR(50), CompanyID VARCHAR(20),
  PaymentCode VARCHAR(20), SupNo VARCHAR(20), VanNo VARCHAR(20), WhsCode VARCHAR(20), OrderType VARCHAR(10),
  OrderFormat VARCHAR(30), OrderNo VARCHAR(30), RefundFormat VARCHAR(30), RefundNo VARCHAR(30),
  ReqFormat VARCHAR(30), ReqNo VARCHAR(30), CountFormat VARCHAR(30), CountNo VARCHAR(30),
  RewardFormat VARCHAR(30), RewardNo VARCHAR(30), PaymentFormat VARCHAR(30), PaymentNo VARCHAR(30),
  POrderFormat VARCHAR(30), POrderNo VARCHAR(30), BuyBottleFormat VARCHAR(30), BuyBottleNo VARCHAR(30),
  CaseInsuranceFormat VARCHAR(30), CaseInsuranceNo VARCHAR(30), CaseRefundFormat VARCHAR(30), CaseRefundNo VARCHAR(30),
  TempInvFormat VARCHAR(30), TempInvNo VARCHAR(30), TransferFormat VARCHAR(30), TransferNo VARCHAR(30),
  InvoiceTBFormat VARCHAR(30), InvoiceTBNo VARCHAR(30), InvCRTBFormat VARCHAR(30), InvCRTBNo VARCHAR(30),
  ReturnTBFormat VARCHAR(30), ReturnTBNo VARCHAR(30), ExchangeFormat VARCHAR(30), ExchangeNo VARCHAR(30),
  CustStockFormat VARCHAR(30), CustStockNo VARCHAR(30), SurveyFormat VARCHAR(30), SurveyNo VARCHAR(30),
  ItemDisc SMALLINT DEFAULT 0, GroupDisc SMALLINT DEFAULT 0, CustDisc SMALLINT DEFAULT 0,
  ShopTypeDisc SMALLINT DEFAULT 0, UseGPS SMALLINT DEFAULT 0,
  BranchCode VARCHAR(20), PrefixCode VARCHAR(10), PriceRequest SMALLINT DEFAULT 0, Active SMALLINT DEFAULT 1,
  GroupCode VARCHAR(20), Volume DOUBLE DEFAULT 0, Exported SMALLINT DEFAULT 0, ExportedDate DATETIME
);

CREATE TABLE SalesProduct (
  SalesNo VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL, PRIMARY KEY (SalesNo, ItemCode)
);

CREATE TABLE Employee (
  EmpCode VARCHAR(20) PRIMARY KEY, EmpName VARCHAR(100), PositionCode VARCHAR(20), EmpStatus VARCHAR(1),
  CompanyID VARCHAR(20), BranchCode VARCHAR(20), ManagerNo VARCHAR(20)
);

CREATE TABLE EmpOfBranch (
  EmpCode VARCHAR(20) NOT NULL, BranchCode VARCHAR(20) NOT NULL, PRIMARY KEY (EmpCode, BranchCode)
);

CREATE TABLE UserAccount (
  UserID VARCHAR(50) PRIMARY KEY, UserName VARCHAR(100), Password VARCHAR(100), GroupID VARCHAR(20),
  PwdNeverExpired SMALLINT DEFAULT 0, Active SMALLINT DEFAULT 0, EmpCode VARCHAR(20) DEFAULT '',
  NumExpired SMALLINT DEFAULT 0, DateExpired VARCHAR(10)
);

CREATE TABLE GroupAccount (
  GroupID VARCHAR(20) PRIMARY KEY, GroupName VARCHAR(100), Active SMALLINT DEFAULT 0
);

CREATE TABLE GroupPermission (
  GroupID VARCHAR(20) NOT NULL, MenuID VARCHAR(20) NOT NULL,
  Viewed SMALLINT DEFAULT 0, Created SMALLINT DEFAULT 0, Modified SMALLINT DEFAULT 0,
  Deleted SMALLINT DEFAULT 0, Approved SMALLINT DEFAULT 0,
  PRIMARY KEY (GroupID, MenuID)
);

CREATE TABLE Menu (MenuID VARCHAR(20) PRIMARY KEY, Visible SMALLINT DEFAULT 1);

-- Products, price lists, trips, shop types, documents (Product.vb, PriceList.vb, DataStructures.vb, TripGroup.vb, TripSchedule.vb, ShopType.vb, DocumentType.vb, DocNumber.vb)
-- AddProduct_Import omits SuperSKU, Exported and ExportedDate: the "not set" and "not exported" filters accept NULL.
CREATE TABLE Item (
  ItemCode VARCHAR(30) NOT NULL PRIMARY KEY,
  ItemDesc VARCHAR(200), Cost DOUBLE DEFAULT 0, Price DOUBLE DEFAULT 0, PackSize INT DEFAULT 0,
  ClassCode VARCHAR(20), CategoryCode VARCHAR(20), IsCancel VARCHAR(1) DEFAULT '0', VatStatus VARCHAR(1),
  UnitName VARCHAR(100), Weight DOUBLE DEFAULT 0, TaxCode VARCHAR(20),
  Factor1 DOUBLE DEFAULT 0, Factor2 DOUBLE DEFAULT 0, Factor3 DOUBLE DEFAULT 0, Factor4 DOUBLE DEFAULT 0,
  Factor5 DOUBLE DEFAULT 0, Factor6 DOUBLE DEFAULT 0, Factor7 DOUBLE DEFAULT 0, Factor8 DOUBLE DEFAULT 0,
  Factor9 DOUBLE DEFAULT 0, Factor10 DOUBLE DEFAULT 0,
  Mix SMALLINT DEFAULT 0, IsCase SMALLINT DEFAULT 0, NoDisc SMALLINT DEFAULT 0, Approved SMALLINT DEFAULT 0,
  SuperSKU VARCHAR(30), Exported SMALLINT, ExportedDate DATETIME
);

-- EditBarcode moves a barcode to another item, so the barcode is the key.
CREATE TABLE Barcode (
  ItemBarcode VARCHAR(50) NOT NULL PRIMARY KEY,
  ItemCode VARCHAR(30),
  KEY (ItemCode)
);

CREATE TABLE ProductGroupDetail (
  GroupCode VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL,
  PRIMARY KEY (GroupCode, ItemCode)
);

CREATE TABLE PromItem (PromType VARCHAR(10), PromCode VARCHAR(30));
CREATE TABLE PromGroupItem (ItemCode VARCHAR(30));
-- A 'PPL' step keeps the price list number in FreeItemCode1.
CREATE TABLE PromStep (PromType VARCHAR(10), FreeItemCode1 VARCHAR(30));

-- Price list headers; AddPriceList_Import omits PriceRequest.
CREATE TABLE GroupPrice (
  PriceListNo VARCHAR(20) NOT NULL PRIMARY KEY,
  PriceListDesc VARCHAR(200), Approved SMALLINT DEFAULT 0, PriceRequest SMALLINT DEFAULT 0
);

-- One row a list, item and unit (Exist_PriceListItem); AddPriceListItem_Import omits UnitVat.
-- Price, DiscLevel1..3 and DiscBaht are read by the GetPriceListItem* lookups.
CREATE TABLE GroupPriceList (
  PriceListNo VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL, UnitCode VARCHAR(20) NOT NULL,
  UnitFactor DOUBLE DEFAULT 0, UnitPrice DOUBLE DEFAULT 0, UnitVat DOUBLE DEFAULT 0,
  Price DOUBLE DEFAULT 0, DiscLevel1 DOUBLE DEFAULT 0, DiscLevel2 DOUBLE DEFAULT 0, DiscLevel3 DOUBLE DEFAULT 0,
  DiscBaht DOUBLE DEFAULT 0,
  PRIMARY KEY (PriceListNo, ItemCode, UnitCode)
);

CREATE TABLE TripGroup (
  GroupCode VARCHAR(20) NOT NULL PRIMARY KEY,
  GroupName VARCHAR(100), BranchCode VARCHAR(20), last_modified DATETIME
);

CREATE TABLE TripGroupMember (GroupCode VARCHAR(20), last_modified DATETIME, KEY (GroupCode));

-- VisitDate is the yyyy-MM-dd text the code cuts with substring(VisitDate,9,2) etc.
CREATE TABLE TripSchedule (
  SalesNo VARCHAR(20) NOT NULL, GroupCode VARCHAR(20) NOT NULL, VisitDate VARCHAR(10) NOT NULL,
  last_modified DATETIME,
  PRIMARY KEY (SalesNo, GroupCode, VisitDate)
);

CREATE TABLE ShopType (
  ShopTypeCode VARCHAR(20) NOT NULL PRIMARY KEY,
  ShopTypeName VARCHAR(100), DiscSeq VARCHAR(20),
  DiscPromByItem1 VARCHAR(20), DiscPromByItem2 VARCHAR(20), DiscPromByItem3 VARCHAR(20),
  DiscPromByGroup1 VARCHAR(20), DiscPromByGroup2 VARCHAR(20), DiscPromByGroup3 VARCHAR(20),
  FreeItemPromByItem1 VARCHAR(20), FreeItemPromByItem2 VARCHAR(20), FreeItemPromByItem3 VARCHAR(20),
  FreeItemPromByGroup1 VARCHAR(20), FreeItemPromByGroup2 VARCHAR(20), FreeItemPromByGroup3 VARCHAR(20),
  DirectShipPromByItem1 VARCHAR(20), DirectShipPromByItem2 VARCHAR(20), DirectShipPromByItem3 VARCHAR(20),
  DirectShipPromByGroup1 VARCHAR(20), DirectShipPromByGroup2 VARCHAR(20), DirectShipPromByGroup3 VARCHAR(20)
);

-- Joined on DiscSeq = shop type code (DiscType 'SH') or customer number (DiscType 'CU').
CREATE TABLE DiscSeqHeader (
  DiscSeq VARCHAR(20) NOT NULL, DiscType VARCHAR(10) NOT NULL, Approved SMALLINT DEFAULT 0,
  PRIMARY KEY (DiscSeq, DiscType)
);

CREATE TABLE DocumentType (
  DocumentTypeCode VARCHAR(20) NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100), WHSRef VARCHAR(20)
);

-- One row: each document's format (prefix then zeros, e.g. TV00000000) and its last number.
-- Exist_DocNumber_NotSet looks for numbers still ''.
CREATE TABLE RunningNumber (
  ToVanFormat VARCHAR(20) DEFAULT '', ToVanNo VARCHAR(20) DEFAULT '',
  ReturnFormat VARCHAR(20) DEFAULT '', ReturnNo VARCHAR(20) DEFAULT '',
  TrnFormat VARCHAR(20) DEFAULT '', TrnNo VARCHAR(20) DEFAULT '',
  CnFormat VARCHAR(20) DEFAULT '', CnNo VARCHAR(20) DEFAULT '',
  AdjustFormat VARCHAR(20) DEFAULT '', AdjustNo VARCHAR(20) DEFAULT '',
  AdjTakeFormat VARCHAR(20) DEFAULT '', AdjTakeNo VARCHAR(20) DEFAULT '',
  ReceivedSuppFormat VARCHAR(20) DEFAULT '', ReceivedSuppNo VARCHAR(20) DEFAULT '',
  ReturnSuppFormat VARCHAR(20) DEFAULT '', ReturnSuppNo VARCHAR(20) DEFAULT '',
  InvoiceFormat VARCHAR(20) DEFAULT '', InvoiceNo VARCHAR(20) DEFAULT '',
  POFormat VARCHAR(20) DEFAULT '', PONo VARCHAR(20) DEFAULT ''
);
