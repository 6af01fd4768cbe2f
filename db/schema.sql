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

-- i7 settings, staff and users (SysConf.vb, Sales.vb, UserAccount.vb, GroupAccount.vb, mdlFunction.vb)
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
