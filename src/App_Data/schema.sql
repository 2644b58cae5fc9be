-- The tables that the prepare-order report reads. Amounts are in the material's small unit.
CREATE TABLE IF NOT EXISTS staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- Shops, the inventories among them
CREATE TABLE IF NOT EXISTS shops (
  ShopID INT NOT NULL PRIMARY KEY,
  ShopName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- Which staff role may use which shop
CREATE TABLE IF NOT EXISTS staffroleshops (
  StaffRoleID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ShopID)
);

-- A large unit holds UnitSmallRatio / UnitLargeRatio small units
CREATE TABLE IF NOT EXISTS materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL,
  MaterialName VARCHAR(200) NOT NULL,
  UnitLargeName VARCHAR(50) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL,
  UnitSmallRatio DECIMAL(18,4) NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- Batch document header; a staff ID of 0 is no staff
CREATE TABLE IF NOT EXISTS documentbatch (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  BatchNumber VARCHAR(50) NOT NULL,
  BatchRefNumber VARCHAR(50) NOT NULL DEFAULT '',
  BatchDate DATE NULL,
  BatchDeliveryDate DATE NULL,
  BatchNote VARCHAR(255) NOT NULL DEFAULT '',
  InsertStaffID INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  CancelStaffID INT NOT NULL DEFAULT 0,
  PRIMARY KEY (DocumentID, ShopID)
) DEFAULT CHARSET = utf8mb4;

-- Batch detail: the amount of a material that the batch prepares for an inventory
CREATE TABLE IF NOT EXISTS documentbatchdetail (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  InventoryID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (DocumentID, ShopID, InventoryID, MaterialID)
);

-- Stock movements of a shop: positive in, negative out
CREATE TABLE IF NOT EXISTS stockmovements (
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  MovementDate DATETIME NOT NULL,
  Amount DECIMAL(18,4) NOT NULL
);
