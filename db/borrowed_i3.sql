-- Tables the SmartGenerate program (001_SmartGenerateDATAEndPeriod/src) reads and writes but does
-- not own: only the columns its SQL names.
CREATE TABLE IF NOT EXISTS Customer (
  CustNo VARCHAR(50) NOT NULL PRIMARY KEY,
  AvgSale DOUBLE DEFAULT 0, AvgItem SMALLINT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS Transac_Header (
  DocNo VARCHAR(50) NOT NULL, TransacType VARCHAR(2) NOT NULL,
  DocDate VARCHAR(10), SalesNo VARCHAR(50), CustNo VARCHAR(50),
  NetTotal DOUBLE DEFAULT 0, DocStatus VARCHAR(1),
  EndDaily SMALLINT DEFAULT 0, EndPeriod SMALLINT DEFAULT 0,
  last_modified TIMESTAMP NULL DEFAULT NULL,
  PRIMARY KEY (DocNo, TransacType)
);

CREATE TABLE IF NOT EXISTS Transac_Detail (
  DocNo VARCHAR(50), TransacType VARCHAR(2),
  ItemCode VARCHAR(50), IsFree SMALLINT DEFAULT 0, Qty DOUBLE DEFAULT 0, UnitCode VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS CustStockHeader (
  CountNo VARCHAR(50) NOT NULL PRIMARY KEY,
  CustNo VARCHAR(50), CountDate VARCHAR(10)
);

CREATE TABLE IF NOT EXISTS CustStockDetail (
  CountNo VARCHAR(50) NOT NULL, ItemCode VARCHAR(50) NOT NULL, Qty DOUBLE DEFAULT 0,
  PRIMARY KEY (CountNo, ItemCode)
);

CREATE TABLE IF NOT EXISTS CustomerPurchase (
  PeriodID VARCHAR(7) NOT NULL, CustNo VARCHAR(50) NOT NULL, NetTotal DOUBLE DEFAULT 0,
  PRIMARY KEY (PeriodID, CustNo)
);
