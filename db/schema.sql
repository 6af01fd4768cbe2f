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

-- Products, price lists, trips, shop types, documents i4b (Product.vb, PriceList.vb, DataStructures.vb, TripGroup.vb, TripSchedule.vb, ShopType.vb, DocumentType.vb, DocNumber.vb)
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
