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
