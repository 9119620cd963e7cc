-- Tables of the sales-jobs domain: addresses, clients, contacts and contact logs, end clients,
-- quotes, jobs and their bills of materials, production pick lists, team roles and timesheets,
-- and the statuses and types those screens pick from.
SET FOREIGN_KEY_CHECKS = 0;

CREATE TABLE Address (
  AddressID INT AUTO_INCREMENT PRIMARY KEY,
  Address1 VARCHAR(100) NULL,
  Address2 VARCHAR(100) NULL,
  Address3 VARCHAR(100) NULL,
  Town VARCHAR(100) NULL,
  County VARCHAR(100) NULL,
  Postcode VARCHAR(20) NULL,
  Country VARCHAR(100) NULL
);

CREATE TABLE Client (
  ClientID INT AUTO_INCREMENT PRIMARY KEY,
  ClientName VARCHAR(200) NOT NULL,
  ClientShortName VARCHAR(50) NULL,
  ClientTypeID INT NULL,
  AccountManagerUID INT NULL,
  AccountRef VARCHAR(50) NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  MainAddressID INT NULL,
  MainFax VARCHAR(50) NULL,
  MainPhone VARCHAR(50) NULL,
  Notes TEXT NULL,
  VATNo VARCHAR(50) NULL,
  CONSTRAINT FK_Client_Address FOREIGN KEY (MainAddressID) REFERENCES Address (AddressID)
);

-- A contact belongs to a client or to a supplier.
CREATE TABLE Contact (
  ContactID INT AUTO_INCREMENT PRIMARY KEY,
  ClientID INT NULL,
  SupplierID INT NULL,
  TitleID INT NULL,
  FirstName VARCHAR(100) NULL,
  LastName VARCHAR(100) NULL,
  Position VARCHAR(100) NULL,
  Department VARCHAR(100) NULL,
  EmailAddress VARCHAR(200) NULL,
  FaxNo VARCHAR(50) NULL,
  HomePhone VARCHAR(50) NULL,
  MobilePhone VARCHAR(50) NULL,
  OfficePhone VARCHAR(50) NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  IsKeyContact TINYINT(1) NOT NULL DEFAULT 0,
  IsPurchaseOrderContact TINYINT(1) NOT NULL DEFAULT 0,
  AddressID INT NULL,
  Notes TEXT NULL,
  CONSTRAINT FK_Contact_Client FOREIGN KEY (ClientID) REFERENCES Client (ClientID),
  CONSTRAINT FK_Contact_Supplier FOREIGN KEY (SupplierID) REFERENCES Supplier (SupplierID),
  CONSTRAINT FK_Contact_Address FOREIGN KEY (AddressID) REFERENCES Address (AddressID)
);

CREATE TABLE ActionPriority (
  ActionPriorityID INT PRIMARY KEY,
  ActionPriorityName VARCHAR(50) NOT NULL
);

CREATE TABLE ActionFilter (
  ActionFilterID INT PRIMARY KEY,
  ActionFilterName VARCHAR(50) NOT NULL,
  DaysAhead INT NULL
);

-- A logged contact with a client or a supplier, with an optional action to be done by a user.
CREATE TABLE ContactLog (
  ContactLogID INT AUTO_INCREMENT PRIMARY KEY,
  ClientID INT NULL,
  SupplierID INT NULL,
  ContactID INT NULL,
  Subject VARCHAR(200) NULL,
  Notes TEXT NULL,
  ActionByUID INT NULL,
  ActionDate DATE NULL,
  ActionPriorityID INT NULL,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  CompletedByUID INT NULL,
  CompletedDateTime DATETIME NULL,
  CONSTRAINT FK_ContactLog_Client FOREIGN KEY (ClientID) REFERENCES Client (ClientID),
  CONSTRAINT FK_ContactLog_Supplier FOREIGN KEY (SupplierID) REFERENCES Supplier (SupplierID),
  CONSTRAINT FK_ContactLog_Contact FOREIGN KEY (ContactID) REFERENCES Contact (ContactID),
  CONSTRAINT FK_ContactLog_ActionPriority FOREIGN KEY (ActionPriorityID) REFERENCES ActionPriority (ActionPriorityID)
);

CREATE TABLE CommType (
  CommTypeID INT PRIMARY KEY,
  CommTypeName VARCHAR(50) NOT NULL
);

-- Each row records the website being taken offline or put back online.
CREATE TABLE WebsiteAction (
  WebsiteActionID INT AUTO_INCREMENT PRIMARY KEY,
  IsWebsiteOffline TINYINT(1) NOT NULL DEFAULT 0,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE EndClient (
  EndClientID INT AUTO_INCREMENT PRIMARY KEY,
  EndClientName VARCHAR(200) NOT NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE QuoteStatus (
  QuoteStatusID INT PRIMARY KEY,
  QuoteStatusName VARCHAR(50) NOT NULL
);

-- A quote; copies of a quote under the same QuoteNo are its versions (VersionNo 1, 2, ...).
CREATE TABLE Quote (
  QuoteID INT AUTO_INCREMENT PRIMARY KEY,
  QuoteNo INT NOT NULL,
  VersionNo INT NOT NULL DEFAULT 1,
  QuoteDate DATE NULL,
  QuoteStatusID INT NOT NULL DEFAULT 1,
  ClientID INT NULL,
  ClientContactID INT NULL,
  EndClientID INT NULL,
  QuoteByUID INT NULL,
  BuildTypeID INT NULL,
  CabTypeID INT NULL,
  ManufacturerID INT NULL,
  VehicleModelID INT NULL,
  ProductionYear INT NULL,
  NoOfAxles INT NULL,
  GVW DECIMAL(18,4) NULL,
  VehicleHeight DECIMAL(18,4) NULL,
  VehicleLength DECIMAL(18,4) NULL,
  VehicleWidth DECIMAL(18,4) NULL,
  HeightDimensionTypeID INT NULL,
  LengthDimensionTypeID INT NULL,
  WidthDimensionTypeID INT NULL,
  VehicleQty INT NULL,
  IVAPrice DECIMAL(19,4) NULL,
  TotalExcVAT DECIMAL(19,4) NULL,
  Notes TEXT NULL,
  AdditionalNotes TEXT NULL,
  FileLocation VARCHAR(500) NULL,
  IsSent TINYINT(1) NOT NULL DEFAULT 0,
  SentDateTime DATETIME NULL,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  UNIQUE KEY UQ_Quote_NoVersion (QuoteNo, VersionNo),
  CONSTRAINT FK_Quote_QuoteStatus FOREIGN KEY (QuoteStatusID) REFERENCES QuoteStatus (QuoteStatusID),
  CONSTRAINT FK_Quote_Client FOREIGN KEY (ClientID) REFERENCES Client (ClientID),
  CONSTRAINT FK_Quote_Contact FOREIGN KEY (ClientContactID) REFERENCES Contact (ContactID),
  CONSTRAINT FK_Quote_EndClient FOREIGN KEY (EndClientID) REFERENCES EndClient (EndClientID),
  CONSTRAINT FK_Quote_Manufacturer FOREIGN KEY (ManufacturerID) REFERENCES Manufacturer (ManufacturerID)
);

CREATE TABLE QuoteItem (
  QuoteItemID INT AUTO_INCREMENT PRIMARY KEY,
  QuoteID INT NOT NULL,
  ItemTypeID INT NULL,
  Notes TEXT NULL,
  CONSTRAINT FK_QuoteItem_Quote FOREIGN KEY (QuoteID) REFERENCES Quote (QuoteID)
);

CREATE TABLE QuoteOption (
  QuoteOptionID INT AUTO_INCREMENT PRIMARY KEY,
  QuoteID INT NOT NULL,
  OptionNo INT NOT NULL,
  Notes TEXT NULL,
  PriceExcVAT DECIMAL(19,4) NULL,
  IsConfirmed TINYINT(1) NOT NULL DEFAULT 0,
  CONSTRAINT FK_QuoteOption_Quote FOREIGN KEY (QuoteID) REFERENCES Quote (QuoteID)
);

CREATE TABLE JobStatus (
  JobStatusID INT PRIMARY KEY,
  JobStatusName VARCHAR(50) NOT NULL
);

CREATE TABLE Job (
  JobID INT AUTO_INCREMENT PRIMARY KEY,
  JobNo INT NOT NULL,
  QuoteID INT NULL,
  JobStatusID INT NOT NULL DEFAULT 1,
  ClientID INT NULL,
  ClientContactID INT NULL,
  EndClientID INT NULL,
  JobByUID INT NULL,
  BuildTypeID INT NULL,
  CabTypeID INT NULL,
  ManufacturerID INT NULL,
  VehicleModelID INT NULL,
  ProductionYear INT NULL,
  NoOfAxles INT NULL,
  GVW DECIMAL(18,4) NULL,
  VehicleHeight DECIMAL(18,4) NULL,
  VehicleLength DECIMAL(18,4) NULL,
  VehicleWidth DECIMAL(18,4) NULL,
  HeightDimensionTypeID INT NULL,
  LengthDimensionTypeID INT NULL,
  WidthDimensionTypeID INT NULL,
  ChassisColour VARCHAR(100) NULL,
  ChassisNo VARCHAR(100) NULL,
  PORef VARCHAR(100) NULL,
  JobPrice DECIMAL(19,4) NULL,
  TotalOptionPriceExcVAT DECIMAL(19,4) NOT NULL DEFAULT 0,
  IsNextJobBatch TINYINT(1) NOT NULL DEFAULT 0,
  IsReadyToPurchase TINYINT(1) NOT NULL DEFAULT 0,
  IsVehicleOnSite TINYINT(1) NOT NULL DEFAULT 0,
  StartDate DATE NULL,
  TargetCompletionDate DATE NULL,
  CompletionDate DATE NULL,
  Notes TEXT NULL,
  AdditionalNotes TEXT NULL,
  FileLocation VARCHAR(500) NULL,
  AddedByUID INT NULL,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  UNIQUE KEY UQ_Job_JobNo (JobNo),
  CONSTRAINT FK_Job_JobStatus FOREIGN KEY (JobStatusID) REFERENCES JobStatus (JobStatusID),
  CONSTRAINT FK_Job_Quote FOREIGN KEY (QuoteID) REFERENCES Quote (QuoteID),
  CONSTRAINT FK_Job_Client FOREIGN KEY (ClientID) REFERENCES Client (ClientID),
  CONSTRAINT FK_Job_Contact FOREIGN KEY (ClientContactID) REFERENCES Contact (ContactID),
  CONSTRAINT FK_Job_EndClient FOREIGN KEY (EndClientID) REFERENCES EndClient (EndClientID),
  CONSTRAINT FK_Job_Manufacturer FOREIGN KEY (ManufacturerID) REFERENCES Manufacturer (ManufacturerID)
);

CREATE TABLE JobItem (
  JobItemID INT AUTO_INCREMENT PRIMARY KEY,
  JobID INT NOT NULL,
  ItemTypeID INT NULL,
  Notes TEXT NULL,
  CONSTRAINT FK_JobItem_Job FOREIGN KEY (JobID) REFERENCES Job (JobID)
);

CREATE TABLE JobOption (
  JobOptionID INT AUTO_INCREMENT PRIMARY KEY,
  JobID INT NOT NULL,
  OptionNo INT NOT NULL,
  Notes TEXT NULL,
  PriceExcVAT DECIMAL(19,4) NULL,
  CONSTRAINT FK_JobOption_Job FOREIGN KEY (JobID) REFERENCES Job (JobID)
);

-- The bill of materials of a job: each JobProduct is a product (or a product selection, a kit)
-- with its quantity; JobProductItem holds the single products it stands for (a kit's items
-- times the quantity, or the product itself).
CREATE TABLE JobProduct (
  JobProductID INT AUTO_INCREMENT PRIMARY KEY,
  JobID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  ItemQty DECIMAL(18,4) NOT NULL DEFAULT 1,
  CONSTRAINT FK_JobProduct_Job FOREIGN KEY (JobID) REFERENCES Job (JobID),
  CONSTRAINT FK_JobProduct_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_JobProduct_ProductOption FOREIGN KEY (ProductOptionID) REFERENCES ProductOption (ProductOptionID)
);

CREATE TABLE JobProductItem (
  JobProductItemID INT AUTO_INCREMENT PRIMARY KEY,
  JobProductID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  ItemQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  CONSTRAINT FK_JobProductItem_JobProduct FOREIGN KEY (JobProductID) REFERENCES JobProduct (JobProductID),
  CONSTRAINT FK_JobProductItem_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_JobProductItem_ProductOption FOREIGN KEY (ProductOptionID) REFERENCES ProductOption (ProductOptionID)
);

CREATE TABLE ProductionListType (
  ProductionListTypeID INT PRIMARY KEY,
  ProductionListTypeName VARCHAR(50) NOT NULL
);

CREATE TABLE ProductionListStatus (
  ProductionListStatusID INT PRIMARY KEY,
  ProductionListStatusName VARCHAR(50) NOT NULL
);

-- A pick list: products picked from stock to production for a job, or returned from it to stock.
CREATE TABLE ProductionList (
  ProductionListID INT AUTO_INCREMENT PRIMARY KEY,
  ProductionListNo INT NOT NULL,
  JobID INT NOT NULL,
  ProductionListTypeID INT NOT NULL DEFAULT 1,
  ProductionListStatusID INT NOT NULL DEFAULT 1,
  ProductionDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ConfirmedByUID INT NULL,
  ConfirmedDateTime DATETIME NULL,
  AddedByUID INT NULL,
  UpdatedByUID INT NULL,
  UpdatedDateTime DATETIME NULL,
  UNIQUE KEY UQ_ProductionList_No (ProductionListNo),
  CONSTRAINT FK_ProductionList_Job FOREIGN KEY (JobID) REFERENCES Job (JobID),
  CONSTRAINT FK_ProductionList_Type FOREIGN KEY (ProductionListTypeID) REFERENCES ProductionListType (ProductionListTypeID),
  CONSTRAINT FK_ProductionList_Status FOREIGN KEY (ProductionListStatusID) REFERENCES ProductionListStatus (ProductionListStatusID)
);

-- ItemQty is what the list asks for; ActualItemQty what is picked (or returned) from/to StockLocationID.
CREATE TABLE ProductionListItem (
  ProductionListItemID INT AUTO_INCREMENT PRIMARY KEY,
  ProductionListID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductOptionID INT NULL,
  StockLocationID INT NULL,
  ItemQty DECIMAL(18,4) NOT NULL DEFAULT 0,
  ActualItemQty DECIMAL(18,4) NULL,
  CONSTRAINT FK_ProductionListItem_List FOREIGN KEY (ProductionListID) REFERENCES ProductionList (ProductionListID),
  CONSTRAINT FK_ProductionListItem_Product FOREIGN KEY (ProductID) REFERENCES Product (ProductID),
  CONSTRAINT FK_ProductionListItem_ProductOption FOREIGN KEY (ProductOptionID) REFERENCES ProductOption (ProductOptionID)
);

CREATE TABLE TeamRole (
  TeamRoleID INT AUTO_INCREMENT PRIMARY KEY,
  TeamRoleName VARCHAR(100) NOT NULL,
  HourlyRate DECIMAL(19,4) NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE Timesheet (
  TimesheetID INT AUTO_INCREMENT PRIMARY KEY,
  JobID INT NOT NULL,
  ItemTypeID INT NULL,
  TeamMemberUID INT NULL,
  TeamRoleID INT NULL,
  TimesheetDate DATE NOT NULL,
  TimesheetHours DECIMAL(18,4) NOT NULL DEFAULT 0,
  HourlyRate DECIMAL(19,4) NULL,
  Notes TEXT NULL,
  LastUpdatedByUID INT NULL,
  LastUpdatedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  CONSTRAINT FK_Timesheet_Job FOREIGN KEY (JobID) REFERENCES Job (JobID),
  CONSTRAINT FK_Timesheet_TeamRole FOREIGN KEY (TeamRoleID) REFERENCES TeamRole (TeamRoleID)
);

CREATE TABLE CostType (
  CostTypeID INT PRIMARY KEY,
  CostTypeName VARCHAR(50) NOT NULL
);

SET FOREIGN_KEY_CHECKS = 1;
