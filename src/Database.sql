-- Schema and seed of the inventory database for MariaDB
CREATE DATABASE IF NOT EXISTS inventory CHARACTER SET utf8mb4;
USE inventory;

CREATE TABLE inventory (InventoryID INT PRIMARY KEY, InventoryCode VARCHAR(20), InventoryName VARCHAR(100));
CREATE TABLE staffrole (StaffRoleID INT PRIMARY KEY, StaffRoleName VARCHAR(50), CanPODocument TINYINT, CanApproveDocument TINYINT,
  CanCancelDocument TINYINT, CanEditMultipleDocDetail TINYINT);
CREATE TABLE staffs (StaffID INT PRIMARY KEY, StaffRoleID INT, StaffFirstName VARCHAR(50), StaffLastName VARCHAR(50));
CREATE TABLE documenttype (DocumentTypeID INT PRIMARY KEY, DocumentTypeName VARCHAR(100), IsUseCompareForm TINYINT,
  CanReceiveAmountUpToPercent INT, NewDocumentOnlyFromTemplate TINYINT, CanEditDocDetailOnlyAmount TINYINT);
CREATE TABLE setting (VATPercent DECIMAL(18,4), CurrencyFormat VARCHAR(20), MaterialQtyFormat VARCHAR(20),
  AuthorizeWindowWhenApproveDocument TINYINT);
CREATE TABLE material (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(20) UNIQUE, MaterialName VARCHAR(100), MaterialTaxType INT);
-- UnitSmallAmount: how many of the material's small unit one such unit holds
CREATE TABLE materialunit (UnitID INT PRIMARY KEY, MaterialID INT, UnitName VARCHAR(50), UnitSmallAmount DECIMAL(18,4),
  DefaultPrice DECIMAL(18,2), IsDefault TINYINT);
CREATE TABLE document (DocumentID INT, ShopID INT, DocumentTypeID INT, DocumentNumber VARCHAR(30), DocumentDate DATE,
  DocumentStatus INT, FromInventoryID INT, ToInventoryID INT, RefDocumentID INT DEFAULT 0, RefShopID INT DEFAULT 0,
  DocumentRefNumber VARCHAR(50) DEFAULT '', DocumentNote VARCHAR(255) DEFAULT '', InsertStaffID INT DEFAULT 0,
  InsertDate DATETIME, UpdateStaffID INT DEFAULT 0, ApproveStaffID INT DEFAULT 0, CancelStaffID INT DEFAULT 0,
  PRIMARY KEY (DocumentID, ShopID));
-- RefDocDetailID: the transfer line a receive line comes from
CREATE TABLE docdetail (DocDetailID INT AUTO_INCREMENT PRIMARY KEY, DocumentID INT, ShopID INT, MaterialID INT, UnitID INT,
  Amount DECIMAL(18,4), PricePerUnit DECIMAL(18,2), DiscountAmount DECIMAL(18,4) DEFAULT 0, DiscountPercent DECIMAL(18,4) DEFAULT 0,
  VATType INT, ReferenceNetPrice DECIMAL(18,4) DEFAULT 0, ReferenceProductTax DECIMAL(18,4) DEFAULT 0,
  RequestSmallAmount DECIMAL(18,4) DEFAULT 0, RefDocDetailID INT DEFAULT 0);

INSERT INTO inventory VALUES (1, 'INV01', 'Main Store'), (2, 'INV02', 'Central Kitchen');
INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1, 1), (2, 'Clerk', 1, 0, 0, 0);
INSERT INTO staffs VALUES (1, 1, 'Anna', 'Manager'), (2, 2, 'Ben', 'Clerk');
INSERT INTO documenttype VALUES (46, 'Transfer Document', 0, 0, 0, 0),
  (47, 'Receive From Transfer With Cost', 1, 10, 0, 0);
INSERT INTO setting VALUES (7, '#,##0.00', '#,##0.00', 0);
INSERT INTO material VALUES (1, 'M001', 'Sugar', 2), (2, 'M002', 'Rice', 1), (3, 'M003', 'Water', 0);
INSERT INTO materialunit VALUES (1, 1, 'Piece', 1, 10, 1), (2, 1, 'Box', 12, 110, 0), (3, 2, 'Kg', 1, 40, 1),
  (4, 3, 'Bottle', 1, 5, 1);
-- Two approved transfers from the Central Kitchen (2) to the Main Store (1)
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, FromInventoryID,
  ToInventoryID, InsertStaffID, InsertDate, ApproveStaffID) VALUES
  (1, 2, 46, 'TR000001', CURDATE() - INTERVAL 3 DAY, 2, 2, 1, 1, NOW(), 1),
  (2, 2, 46, 'TR000002', CURDATE() - INTERVAL 2 DAY, 2, 2, 1, 1, NOW(), 1);
INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, VATType, RequestSmallAmount) VALUES
  (1, 2, 1, 2, 2, 110, 2, 24), (1, 2, 2, 3, 5, 40, 1, 6), (2, 2, 3, 4, 10, 5, 0, 10);
