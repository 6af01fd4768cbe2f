-- Borrowed by i7 (Sales.vb, ExportQAD.vb); the owners write the full tables.
CREATE TABLE IF NOT EXISTS Item (ItemCode VARCHAR(30) PRIMARY KEY, SuperSKU VARCHAR(30), ItemDesc VARCHAR(200));
CREATE TABLE IF NOT EXISTS Transac_Header (
  DocNo VARCHAR(30), TransacType VARCHAR(2), DocDate VARCHAR(10), SalesNo VARCHAR(20)
);
