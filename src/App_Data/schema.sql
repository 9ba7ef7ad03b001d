-- The tables that the prefinish stock report reads, with its settings rows; the start script loads it.
-- Amounts are in small units: a material's large unit holds UnitSmallRatio / UnitLargeRatio small units.
CREATE TABLE IF NOT EXISTS productlevel (ProductLevelID INT PRIMARY KEY, ProductLevelName VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS staffroleinventory (StaffRoleID INT NOT NULL, ProductLevelID INT NOT NULL, PRIMARY KEY (StaffRoleID, ProductLevelID));
CREATE TABLE IF NOT EXISTS materialgroup (MaterialGroupID INT PRIMARY KEY, MaterialGroupName VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS materialdept (MaterialDeptID INT PRIMARY KEY, MaterialGroupID INT NOT NULL, MaterialDeptName VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS materials (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(50), MaterialName VARCHAR(200), MaterialDeptID INT NOT NULL,
  IsPrefinish TINYINT(1) NOT NULL DEFAULT 0, UnitLargeName VARCHAR(50),
  UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1, UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1);
CREATE TABLE IF NOT EXISTS document (DocumentID INT AUTO_INCREMENT PRIMARY KEY, DocumentTypeID INT NOT NULL, InventoryID INT NOT NULL, DocumentDate DATE NOT NULL);
CREATE TABLE IF NOT EXISTS docdetail (DocumentID INT NOT NULL, MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL DEFAULT 0, OrderAmount DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS documenttypeproperty (DocumentTypeID INT PRIMARY KEY, HasOrderAmountDocumentForPrefinish TINYINT(1) NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS formatsetting (MaterialQtyFormat VARCHAR(50) NOT NULL, DateFormat VARCHAR(50) NOT NULL);

INSERT IGNORE INTO documenttypeproperty VALUES (12, 0);
INSERT INTO formatsetting SELECT '#,##0.00', 'dd/MM/yyyy' FROM DUAL WHERE NOT EXISTS (SELECT * FROM formatsetting);
