-- Stock-lookups domain: lookup lists, depots and stock locations, stock movements, current
-- stock, stock allocation and stocktakes. Links to other domains' tables (Product, Job,
-- PurchaseOrderLine ...) are plain ID columns: those tables are loaded by their own files.

CREATE TABLE Title (
  TitleID INT AUTO_INCREMENT PRIMARY KEY,
  TitleName VARCHAR(50) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE ClientType (
  ClientTypeID INT AUTO_INCREMENT PRIMARY KEY,
  ClientTypeName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE VATType (
  VATTypeID INT AUTO_INCREMENT PRIMARY KEY,
  VATTypeName VARCHAR(50) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  SortOrder INT NOT NULL DEFAULT 0
);

CREATE TABLE VATRate (
  VATRateID INT AUTO_INCREMENT PRIMARY KEY,
  VATTypeID INT NOT NULL,
  VATRate DECIMAL(9,4) NOT NULL,
  DateFrom DATE NOT NULL,
  DateTo DATE NULL,
  CONSTRAINT FK_VATRate_VATType FOREIGN KEY (VATTypeID) REFERENCES VATType (VATTypeID)
);

CREATE TABLE BuildType (
  BuildTypeID INT AUTO_INCREMENT PRIMARY KEY,
  BuildTypeName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE CabType (
  CabTypeID INT AUTO_INCREMENT PRIMARY KEY,
  CabTypeName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE DimensionType (
  DimensionTypeID INT AUTO_INCREMENT PRIMARY KEY,
  DimensionTypeName VARCHAR(100) NOT NULL
);

CREATE TABLE ItemType (
  ItemTypeID INT AUTO_INCREMENT PRIMARY KEY,
  ItemTypeName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  SortOrder INT NOT NULL DEFAULT 0
);

CREATE TABLE VehicleModel (
  VehicleModelID INT AUTO_INCREMENT PRIMARY KEY,
  VehicleModelName VARCHAR(100) NOT NULL,
  ManufacturerID INT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE Location (
  LocationID INT AUTO_INCREMENT PRIMARY KEY,
  LocationName VARCHAR(100) NOT NULL,
  AddressID INT NULL,
  DefaultStockLocationID INT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  Notes TEXT NULL,
  PhoneNo VARCHAR(50) NULL
);

CREATE TABLE StockLocation (
  StockLocationID INT AUTO_INCREMENT PRIMARY KEY,
  LocationID INT NOT NULL,
  StockLocationName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  CONSTRAINT FK_StockLocation_Location FOREIGN KEY (LocationID) REFERENCES Location (LocationID)
);

CREATE TABLE MovementType (
  MovementTypeID INT PRIMARY KEY,
  MovementTypeName VARCHAR(100) NOT NULL
);

CREATE TABLE StocktakeType (
  StocktakeTypeID INT PRIMARY KEY,
  StocktakeTypeName VARCHAR(50) NOT NULL
);

CREATE TABLE StockTake (
  StockTakeID INT AUTO_INCREMENT PRIMARY KEY,
  StockTakeNo INT NOT NULL,
  StockTakeTypeID INT NOT NULL,
  LocationID INT NOT NULL,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ConfirmedByUID INT NULL,
  ConfirmedDateTime DATETIME NULL,
  CONSTRAINT FK_StockTake_Type FOREIGN KEY (StockTakeTypeID) REFERENCES StocktakeType (StocktakeTypeID),
  CONSTRAINT FK_StockTake_Location FOREIGN KEY (LocationID) REFERENCES Location (LocationID)
);

CREATE TABLE StocktakeItem (
  StockTakeItemID INT AUTO_INCREMENT PRIMARY KEY,
  StockTakeID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  StockLocationID INT NOT NULL,
  ExpectedItemQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  ActualItemQty DECIMAL(18,4) NULL,
  CountByUID INT NULL,
  CountDateTime DATETIME NULL,
  CONSTRAINT FK_StocktakeItem_StockTake FOREIGN KEY (StockTakeID) REFERENCES StockTake (StockTakeID) ON DELETE CASCADE,
  CONSTRAINT FK_StocktakeItem_StockLocation FOREIGN KEY (StockLocationID) REFERENCES StockLocation (StockLocationID)
);

CREATE TABLE Movement (
  MovementID INT AUTO_INCREMENT PRIMARY KEY,
  MovementTypeID INT NOT NULL,
  MovementDateTime DATETIME NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  StockLocationID INT NOT NULL,
  ItemQty DECIMAL(18,4) NOT NULL,
  Notes TEXT NULL,
  PurchaseOrderLineID INT NULL,
  PurchaseOrderCreditLineID INT NULL,
  ProductionListItemID INT NULL,
  StockTakeID INT NULL,
  IsCurrent TINYINT(1) NOT NULL DEFAULT 1,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  KEY IX_Movement_Stock (ProductID, ProductOptionID, StockLocationID),
  CONSTRAINT FK_Movement_Type FOREIGN KEY (MovementTypeID) REFERENCES MovementType (MovementTypeID),
  CONSTRAINT FK_Movement_StockLocation FOREIGN KEY (StockLocationID) REFERENCES StockLocation (StockLocationID)
);

-- Stock on hand per product / option / stock location, rebuilt from the current movements.
CREATE TABLE CurrentStock (
  CurrentStockID INT AUTO_INCREMENT PRIMARY KEY,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  StockLocationID INT NOT NULL,
  StockQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  Notes TEXT NULL,
  UNIQUE KEY UQ_CurrentStock (ProductID, ProductOptionID, StockLocationID)
);

CREATE TABLE StockAllocationType (
  StockAllocationTypeID INT PRIMARY KEY,
  StockAllocationTypeName VARCHAR(50) NOT NULL
);

-- Stock set aside for a job: positive rows allocate, negative rows release.
CREATE TABLE StockAllocation (
  StockAllocationID INT AUTO_INCREMENT PRIMARY KEY,
  StockAllocationTypeID INT NOT NULL,
  JobID INT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  PurchaseOrderLineID INT NULL,
  MovementID INT NULL,
  ItemQty DECIMAL(18,4) NOT NULL,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  KEY IX_StockAllocation_Job (JobID, ProductID, ProductOptionID),
  CONSTRAINT FK_StockAllocation_Type FOREIGN KEY (StockAllocationTypeID) REFERENCES StockAllocationType (StockAllocationTypeID)
);
