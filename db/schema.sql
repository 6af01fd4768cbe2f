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
