-- Tables of the products-purchasing domain: products, product options and kits (product
-- selections), manufacturers, suppliers and their prices, purchase orders, their lines and
-- credit lines, and the order/delivery statuses and credit types they pick from.
SET FOREIGN_KEY_CHECKS = 0;

CREATE TABLE Manufacturer (
  ManufacturerID INT AUTO_INCREMENT PRIMARY KEY,
  ManufacturerName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE ProductType (
  ProductTypeID INT AUTO_INCREMENT PRIMARY KEY,
  ProductTypeName VARCHAR(100) NOT NULL,
  HasProductOption TINYINT(1) NOT NULL DEFAULT 0,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE Product (
  ProductID INT AUTO_INCREMENT PRIMARY KEY,
  ProductNo INT NOT NULL,
  ProductName VARCHAR(200) NOT NULL,
  ProductTypeID INT NOT NULL,
  ClientID INT NULL,
  EndClientID INT NULL,
  DefaultStockLocationID INT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  IsConsumable TINYINT(1) NOT NULL DEFAULT 0,
  Notes TEXT NULL,
  TargetQty DECIMAL(18,4) NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  UNIQUE KEY UQ_Product_ProductNo (ProductNo),
  CONSTRAINT FK_Product_ProductType FOREIGN KEY (ProductTypeID) REFERENCES ProductType (ProductTypeID)
);

CREATE TABLE ProductOption (
  ProductOptionID INT AUTO_INCREMENT PRIMARY KEY,
  ProductID INT NOT NULL,
  ProductOptionName VARCHAR(200) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  CONSTRAINT FK_ProductOption_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID)
);

-- The items of a product selection (a kit): ParentProductID is the kit.
CREATE TABLE ProductSelectionItem (
  ProductSelectionItemID INT AUTO_INCREMENT PRIMARY KEY,
  ParentProductID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  ItemQty DECIMAL(18,4) NOT NULL DEFAULT 1,
  LastUpdatedByUID INT NULL,
  LastUpdatedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  CONSTRAINT FK_ProductSelectionItem_Parent FOREIGN KEY (ParentProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_ProductSelectionItem_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_ProductSelectionItem_ProductOption FOREIGN KEY (ProductOptionID) REFERENCES ProductOption (ProductOptionID)
);

CREATE TABLE SupplierType (
  SupplierTypeID INT AUTO_INCREMENT PRIMARY KEY,
  SupplierTypeName VARCHAR(100) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE Supplier (
  SupplierID INT AUTO_INCREMENT PRIMARY KEY,
  SupplierName VARCHAR(200) NOT NULL,
  SupplierTypeID INT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  MainAddressID INT NULL,
  MainFax VARCHAR(50) NULL,
  MainPhone VARCHAR(50) NULL,
  Notes TEXT NULL,
  SageAccountRef VARCHAR(50) NULL,
  VATNo VARCHAR(50) NULL,
  CONSTRAINT FK_Supplier_SupplierType FOREIGN KEY (SupplierTypeID) REFERENCES SupplierType (SupplierTypeID)
);

-- A supplier's price for a product, bought in batches of BatchSize at BatchPrice.
CREATE TABLE SupplierProduct (
  SupplierProductID INT AUTO_INCREMENT PRIMARY KEY,
  SupplierID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductCode VARCHAR(100) NULL,
  BatchPrice DECIMAL(19,4) NULL,
  BatchSize INT NOT NULL DEFAULT 1,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  IsCurrent TINYINT(1) NOT NULL DEFAULT 0,
  LastUpdatedByUID INT NULL,
  LastUpdatedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  CONSTRAINT FK_SupplierProduct_Supplier FOREIGN KEY (SupplierID) REFERENCES Supplier (SupplierID),
  CONSTRAINT FK_SupplierProduct_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID)
);

CREATE TABLE OrderStatus (
  OrderStatusID INT PRIMARY KEY,
  OrderStatusName VARCHAR(50) NOT NULL,
  SortOrder INT NOT NULL DEFAULT 0
);

CREATE TABLE DeliveryStatus (
  DeliveryStatusID INT PRIMARY KEY,
  DeliveryStatusName VARCHAR(50) NOT NULL
);

CREATE TABLE CreditType (
  CreditTypeID INT PRIMARY KEY,
  CreditTypeName VARCHAR(50) NOT NULL
);

CREATE TABLE PurchaseOrder (
  PurchaseOrderID INT AUTO_INCREMENT PRIMARY KEY,
  PurchaseOrderNo INT NOT NULL,
  SupplierID INT NOT NULL,
  PurchaseByUID INT NULL,
  OrderStatusID INT NOT NULL DEFAULT 1,
  OrderDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  DeliveryLocationID INT NULL,
  ScheduledDeliveryDateTime DATETIME NULL,
  GoodsExcVAT DECIMAL(19,4) NOT NULL DEFAULT 0,
  DeliveryExcVAT DECIMAL(19,4) NOT NULL DEFAULT 0,
  CreditExcVAT DECIMAL(19,4) NOT NULL DEFAULT 0,
  TotalExcVAT DECIMAL(19,4) NOT NULL DEFAULT 0,
  IsAutoPopulate TINYINT(1) NOT NULL DEFAULT 0,
  PrivateNotes TEXT NULL,
  PublicNotes TEXT NULL,
  ConfirmedDateTime DATETIME NULL,
  SentDateTime DATETIME NULL,
  LastDeliveryDateTime DATETIME NULL,
  UNIQUE KEY UQ_PurchaseOrder_No (PurchaseOrderNo),
  CONSTRAINT FK_PurchaseOrder_Supplier FOREIGN KEY (SupplierID) REFERENCES Supplier (SupplierID),
  CONSTRAINT FK_PurchaseOrder_OrderStatus FOREIGN KEY (OrderStatusID) REFERENCES OrderStatus (OrderStatusID)
);

-- One line of a purchase order. ItemQty = BatchQty * BatchSize; ItemPrice = BatchPrice / BatchSize;
-- LinePrice = BatchQty * BatchPrice. The delivery quantities are those checked in against the line
-- (usp_ProcessMovement_PurchaseStockDelivery adds to them).
CREATE TABLE PurchaseOrderLine (
  PurchaseOrderLineID INT AUTO_INCREMENT PRIMARY KEY,
  PurchaseOrderID INT NOT NULL,
  PurchaseOrderLineNo INT NOT NULL,
  SupplierProductID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  BatchPrice DECIMAL(19,4) NOT NULL DEFAULT 0,
  BatchQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  BatchSize INT NOT NULL DEFAULT 1,
  ItemQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  ItemPrice DECIMAL(19,4) NOT NULL DEFAULT 0,
  LinePrice DECIMAL(19,4) NOT NULL DEFAULT 0,
  Notes TEXT NULL,
  DeliveryStatusID INT NOT NULL DEFAULT 1,
  DeliveryQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  FaultyQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  RejectQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  NonDeliveryQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  LastDeliveryDateTime DATETIME NULL,
  CONSTRAINT FK_PurchaseOrderLine_PurchaseOrder FOREIGN KEY (PurchaseOrderID) REFERENCES PurchaseOrder (PurchaseOrderID),
  CONSTRAINT FK_PurchaseOrderLine_SupplierProduct FOREIGN KEY (SupplierProductID) REFERENCES SupplierProduct (SupplierProductID),
  CONSTRAINT FK_PurchaseOrderLine_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_PurchaseOrderLine_ProductOption FOREIGN KEY (ProductOptionID) REFERENCES ProductOption (ProductOptionID),
  CONSTRAINT FK_PurchaseOrderLine_DeliveryStatus FOREIGN KEY (DeliveryStatusID) REFERENCES DeliveryStatus (DeliveryStatusID)
);

CREATE TABLE PurchaseOrderCreditLine (
  PurchaseOrderCreditLineID INT AUTO_INCREMENT PRIMARY KEY,
  PurchaseOrderID INT NOT NULL,
  PurchaseOrderLineID INT NULL,
  CreditTypeID INT NOT NULL,
  ProductID INT NULL,
  ProductOptionID INT NULL,
  CreditItemQty DECIMAL(18,4) NULL,
  CreditItemPrice DECIMAL(19,4) NULL,
  CreditLinePrice DECIMAL(19,4) NOT NULL DEFAULT 0,
  Notes TEXT NULL,
  CONSTRAINT FK_PurchaseOrderCreditLine_PurchaseOrder FOREIGN KEY (PurchaseOrderID) REFERENCES PurchaseOrder (PurchaseOrderID),
  CONSTRAINT FK_PurchaseOrderCreditLine_Line FOREIGN KEY (PurchaseOrderLineID) REFERENCES PurchaseOrderLine (PurchaseOrderLineID),
  CONSTRAINT FK_PurchaseOrderCreditLine_CreditType FOREIGN KEY (CreditTypeID) REFERENCES CreditType (CreditTypeID)
);

SET FOREIGN_KEY_CHECKS = 1;
