-- Borrowed by i7 (Sales.vb); the owners (i4b, i6b) write the full tables.
CREATE TABLE IF NOT EXISTS Item (ItemCode VARCHAR(30) PRIMARY KEY, SuperSKU VARCHAR(30), ItemDesc VARCHAR(200));
CREATE TABLE IF NOT EXISTS Transac_Header (SalesNo VARCHAR(20), TransacType VARCHAR(2), DocDate VARCHAR(10));
