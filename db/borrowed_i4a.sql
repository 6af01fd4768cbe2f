-- Tables owned by others that i4a's queries join (ProductClass.vb, Category.vb): just the columns used.
CREATE TABLE IF NOT EXISTS Item (
  ItemCode VARCHAR(30) NOT NULL PRIMARY KEY,
  ClassCode VARCHAR(20), CategoryCode VARCHAR(20)
);
CREATE TABLE IF NOT EXISTS ProductGroupDetail (
  GroupCode VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL,
  PRIMARY KEY (GroupCode, ItemCode)
);
CREATE TABLE IF NOT EXISTS StockOnVan (
  VanNo VARCHAR(20) NOT NULL, ItemCode VARCHAR(30) NOT NULL,
  OnhandQty DOUBLE DEFAULT 0, DamageQty DOUBLE DEFAULT 0
);
CREATE TABLE IF NOT EXISTS Sales (
  SalesNo VARCHAR(20) NOT NULL PRIMARY KEY,
  GroupCode VARCHAR(20)
);
