-- Procedures of the sales-jobs domain, named and with parameters as the DAL silos call them.
-- Uses ufn_ToBit / ufn_ToInt / ufn_StockQty / ufn_ProductCode (products-purchasing.sql) and
-- fn_CurrentDBUserID() (permissions.sql).
DELIMITER $$

-- ---------------------------------------------------------------- helpers
CREATE FUNCTION ufn_DimensionText(p_Value DECIMAL(18,4), p_DimensionTypeID INT)
RETURNS VARCHAR(100) NOT DETERMINISTIC READS SQL DATA
RETURN CASE WHEN p_Value IS NULL THEN NULL
            ELSE CONCAT_WS(' ', TRIM(TRAILING '.' FROM TRIM(TRAILING '0' FROM CAST(p_Value AS CHAR))),
                           (SELECT d.DimensionTypeName FROM DimensionType d WHERE d.DimensionTypeID = p_DimensionTypeID)) END$$

CREATE FUNCTION ufn_QuoteNoText(p_QuoteNo INT, p_VersionNo INT)
RETURNS VARCHAR(30) DETERMINISTIC
RETURN CONCAT('Q', LPAD(p_QuoteNo, 5, '0'), '-', p_VersionNo)$$

CREATE FUNCTION ufn_JobFullName(p_JobID INT)
RETURNS VARCHAR(300) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT CONCAT('J', LPAD(j.JobNo, 5, '0'), COALESCE(CONCAT(' - ', c.ClientName), ''),
                      COALESCE(CONCAT(' - ', NULLIF(j.ChassisNo, '')), ''))
        FROM Job j LEFT JOIN Client c ON c.ClientID = j.ClientID WHERE j.JobID = p_JobID)$$

-- Unit cost of a product: its preferred supplier's batch price over the batch size.
CREATE FUNCTION ufn_ItemPrice(p_ProductID INT)
RETURNS DECIMAL(19,4) NOT DETERMINISTIC READS SQL DATA
RETURN COALESCE((SELECT sp.BatchPrice / sp.BatchSize FROM SupplierProduct sp
                 WHERE sp.ProductID = p_ProductID AND sp.BatchSize > 0
                 ORDER BY sp.IsCurrent DESC, sp.IsActive DESC, sp.SupplierProductID LIMIT 1), 0)$$

-- Bill-of-materials quantity of a product (option) on a job.
CREATE FUNCTION ufn_JobBOMQty(p_JobID INT, p_ProductID INT, p_ProductOptionID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(i.ItemQty), 0) FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
        WHERE jp.JobID = p_JobID AND i.ProductID = p_ProductID AND i.ProductOptionID <=> p_ProductOptionID)$$

-- Quantity taken into production for a job: confirmed pick lists less confirmed returns.
CREATE FUNCTION ufn_JobUsedQty(p_JobID INT, p_ProductID INT, p_ProductOptionID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(CASE pl.ProductionListTypeID WHEN 1 THEN 1 ELSE -1 END * COALESCE(pli.ActualItemQty, 0)), 0)
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.JobID = p_JobID AND pl.ProductionListStatusID = 2
          AND pli.ProductID = p_ProductID AND pli.ProductOptionID <=> p_ProductOptionID)$$

-- Quantity on a job's unconfirmed pick lists.
CREATE FUNCTION ufn_JobPendingQty(p_JobID INT, p_ProductID INT, p_ProductOptionID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(COALESCE(pli.ActualItemQty, 0)), 0)
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.JobID = p_JobID AND pl.ProductionListStatusID = 1 AND pl.ProductionListTypeID = 1
          AND pli.ProductID = p_ProductID AND pli.ProductOptionID <=> p_ProductOptionID)$$

-- Quantity on order for a job: stock allocated to it on purchase order lines not yet delivered.
CREATE FUNCTION ufn_JobPurchaseQty(p_JobID INT, p_ProductID INT, p_ProductOptionID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(sa.ItemQty), 0)
        FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
        JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
        WHERE sa.JobID = p_JobID AND sa.ProductID = p_ProductID AND sa.ProductOptionID <=> p_ProductOptionID
          AND sa.StockAllocationTypeID = 1 AND po.OrderStatusID NOT IN (6, 7, 8, 10))$$

CREATE FUNCTION ufn_JobStockCost(p_JobID INT)
RETURNS DECIMAL(19,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(CASE pl.ProductionListTypeID WHEN 1 THEN 1 ELSE -1 END * COALESCE(pli.ActualItemQty, 0)
                            * ufn_ItemPrice(pli.ProductID)), 0)
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.JobID = p_JobID AND pl.ProductionListStatusID = 2)$$

CREATE FUNCTION ufn_JobLabourCost(p_JobID INT)
RETURNS DECIMAL(19,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(t.TimesheetHours * COALESCE(t.HourlyRate, 0)), 0) FROM Timesheet t WHERE t.JobID = p_JobID)$$

-- A purchase order's delivery charge shared over its jobs by the value of the stock allocated to each.
CREATE FUNCTION ufn_JobDeliveryCost(p_JobID INT)
RETURNS DECIMAL(19,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(po.DeliveryExcVAT * x.JobValue / NULLIF(po.GoodsExcVAT, 0)), 0)
        FROM (SELECT l.PurchaseOrderID, SUM(sa.ItemQty * l.ItemPrice) AS JobValue
              FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
              WHERE sa.JobID = p_JobID AND sa.StockAllocationTypeID = 1 GROUP BY l.PurchaseOrderID) x
        JOIN PurchaseOrder po ON po.PurchaseOrderID = x.PurchaseOrderID WHERE po.OrderStatusID <> 8)$$

-- ---------------------------------------------------------------- Address
CREATE PROCEDURE usp_GetAddress(IN AddressID INT)
BEGIN
  SELECT a.AddressID, a.Address1, a.Address2, a.Address3, a.Town, a.County, a.Postcode, a.Country,
         CONCAT_WS(', ', NULLIF(a.Address1, ''), NULLIF(a.Town, ''), NULLIF(a.Postcode, '')) AS ShortAddress,
         CASE WHEN COALESCE(a.Postcode, '') <> '' THEN
              CONCAT('https://www.google.com/maps/search/?api=1&query=', REPLACE(TRIM(a.Postcode), ' ', '+')) END AS PostcodeURL
  FROM Address a
  WHERE (AddressID IS NULL OR a.AddressID = AddressID);
END$$

CREATE PROCEDURE usp_SaveAddress(IN Address1 VARCHAR(100), IN Address2 VARCHAR(100), IN Address3 VARCHAR(100), INOUT AddressID INT, IN Country VARCHAR(100), IN County VARCHAR(100), IN Postcode VARCHAR(20), IN Town VARCHAR(100))
BEGIN
  IF COALESCE(AddressID, 0) = 0 THEN
    INSERT INTO Address (Address1, Address2, Address3, Town, County, Postcode, Country)
    VALUES (Address1, Address2, Address3, Town, County, Postcode, Country);
    SET AddressID = LAST_INSERT_ID();
  ELSE
    UPDATE Address a SET a.Address1 = Address1, a.Address2 = Address2, a.Address3 = Address3, a.Town = Town,
      a.County = County, a.Postcode = Postcode, a.Country = Country
    WHERE a.AddressID = AddressID;
  END IF;
END$$

-- Removes addresses that nothing refers to any more.
CREATE PROCEDURE usp_ProcessAddress_DeleteOrphans()
BEGIN
  DELETE a FROM Address a
  WHERE NOT EXISTS (SELECT 1 FROM Client c WHERE c.MainAddressID = a.AddressID)
    AND NOT EXISTS (SELECT 1 FROM Supplier s WHERE s.MainAddressID = a.AddressID)
    AND NOT EXISTS (SELECT 1 FROM Contact ct WHERE ct.AddressID = a.AddressID)
    AND NOT EXISTS (SELECT 1 FROM Location l WHERE l.AddressID = a.AddressID);
END$$

-- ---------------------------------------------------------------- Client
CREATE PROCEDURE usp_GetClient(IN ClientID INT)
BEGIN
  SELECT c.ClientID, c.ClientName, c.ClientShortName, c.ClientTypeID, ctp.ClientTypeName, c.AccountManagerUID,
         u.DisplayName AS AccountManagerUserDisplayName, c.AccountRef, c.IsActive, c.MainAddressID,
         a.Address1, a.Address2, a.Address3, a.Town, a.County, a.Postcode, a.Country,
         c.MainFax, c.MainPhone, c.Notes, c.VATNo,
         kc.KeyContactName, kc.EmailAddress AS KeyContactEmail, kc.OfficePhone AS KeyContactPhone,
         ufn_ToInt((SELECT COUNT(*) FROM Contact x WHERE x.ClientID = c.ClientID)) AS ContactCount,
         ufn_ToInt((SELECT COUNT(*) FROM ContactLog x WHERE x.ClientID = c.ClientID)) AS ContactLogCount
  FROM Client c
  LEFT JOIN ClientType ctp ON ctp.ClientTypeID = c.ClientTypeID
  LEFT JOIN DBUser u ON u.DBUserID = c.AccountManagerUID
  LEFT JOIN Address a ON a.AddressID = c.MainAddressID
  LEFT JOIN (SELECT x.ClientID, CONCAT_WS(' ', x.FirstName, x.LastName) AS KeyContactName, x.EmailAddress, x.OfficePhone,
                    ROW_NUMBER() OVER (PARTITION BY x.ClientID ORDER BY x.ContactID) AS rn
             FROM Contact x WHERE x.ClientID IS NOT NULL AND x.IsKeyContact = 1 AND x.IsActive = 1) kc
         ON kc.ClientID = c.ClientID AND kc.rn = 1
  WHERE (ClientID IS NULL OR c.ClientID = ClientID)
  ORDER BY c.ClientName;
END$$

CREATE PROCEDURE usp_SaveClient(IN AccountManagerUID INT, IN AccountRef VARCHAR(50), INOUT ClientID INT, IN ClientName VARCHAR(200), IN ClientShortName VARCHAR(50), IN ClientTypeID INT, IN IsActive TINYINT(1), IN MainAddressID INT, IN MainFax VARCHAR(50), IN MainPhone VARCHAR(50), IN Notes TEXT, IN VATNo VARCHAR(50))
BEGIN
  IF TRIM(COALESCE(ClientName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Client Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM Client c WHERE c.ClientName = ClientName AND NOT (c.ClientID <=> ClientID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Client with this name already exists';
  END IF;
  IF COALESCE(ClientID, 0) = 0 THEN
    INSERT INTO Client (ClientName, ClientShortName, ClientTypeID, AccountManagerUID, AccountRef, IsActive,
                        MainAddressID, MainFax, MainPhone, Notes, VATNo)
    VALUES (ClientName, ClientShortName, ClientTypeID, AccountManagerUID, AccountRef, COALESCE(IsActive, 1),
            MainAddressID, MainFax, MainPhone, Notes, VATNo);
    SET ClientID = LAST_INSERT_ID();
  ELSE
    UPDATE Client c SET c.ClientName = ClientName, c.ClientShortName = ClientShortName, c.ClientTypeID = ClientTypeID,
      c.AccountManagerUID = AccountManagerUID, c.AccountRef = AccountRef, c.IsActive = COALESCE(IsActive, 1),
      c.MainAddressID = MainAddressID, c.MainFax = MainFax, c.MainPhone = MainPhone, c.Notes = Notes, c.VATNo = VATNo
    WHERE c.ClientID = ClientID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteClient(IN ClientID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Quote q WHERE q.ClientID = ClientID) OR EXISTS (SELECT 1 FROM Job j WHERE j.ClientID = ClientID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Client has Quotes or Jobs and cannot be deleted';
  END IF;
  UPDATE Product p SET p.ClientID = NULL WHERE p.ClientID = ClientID;
  DELETE FROM ContactLog WHERE ContactLog.ClientID = ClientID;
  DELETE FROM Contact WHERE Contact.ClientID = ClientID;
  DELETE FROM Client WHERE Client.ClientID = ClientID;
END$$

CREATE PROCEDURE usp_GetClient_List(IN DBSearchText VARCHAR(200), IN AccountManagerUID INT, IN ClientTypeID INT, IN IsActive TINYINT(1))
BEGIN
  SELECT c.ClientID, c.ClientName, c.ClientTypeID, ctp.ClientTypeName, c.AccountManagerUID,
         u.DisplayName AS AccountManagerUserDisplayName, c.IsActive,
         kc.KeyContactName, kc.EmailAddress AS KeyContactEmail
  FROM Client c
  LEFT JOIN ClientType ctp ON ctp.ClientTypeID = c.ClientTypeID
  LEFT JOIN DBUser u ON u.DBUserID = c.AccountManagerUID
  LEFT JOIN (SELECT x.ClientID, CONCAT_WS(' ', x.FirstName, x.LastName) AS KeyContactName, x.EmailAddress,
                    ROW_NUMBER() OVER (PARTITION BY x.ClientID ORDER BY x.ContactID) AS rn
             FROM Contact x WHERE x.ClientID IS NOT NULL AND x.IsKeyContact = 1 AND x.IsActive = 1) kc
         ON kc.ClientID = c.ClientID AND kc.rn = 1
  WHERE (COALESCE(IsActive, 0) = 0 OR c.IsActive = 1)
    AND (AccountManagerUID IS NULL OR c.AccountManagerUID = AccountManagerUID)
    AND (ClientTypeID IS NULL OR c.ClientTypeID = ClientTypeID)
    AND (COALESCE(DBSearchText, '') = '' OR c.ClientName LIKE CONCAT('%', DBSearchText, '%')
         OR c.ClientShortName LIKE CONCAT('%', DBSearchText, '%') OR c.AccountRef LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY c.ClientName;
END$$

CREATE PROCEDURE usp_GetClient_SimpleList(IN IsActive TINYINT(1))
BEGIN
  SELECT c.ClientID, c.ClientName, c.IsActive
  FROM Client c
  WHERE (COALESCE(IsActive, 0) = 0 OR c.IsActive = 1)
  ORDER BY c.ClientName;
END$$

-- ---------------------------------------------------------------- Contact
CREATE PROCEDURE usp_GetContact(IN ClientID INT, IN ContactID INT, IN IsActive TINYINT(1), IN SupplierID INT)
BEGIN
  SELECT c.ContactID, c.ClientID, c.SupplierID, c.TitleID, c.FirstName, c.LastName,
         CONCAT_WS(' ', t.TitleName, c.FirstName, c.LastName) AS ContactName,
         CONCAT_WS(' ', c.FirstName, c.LastName) AS ContactShortName,
         c.Position, c.Department, c.EmailAddress, c.FaxNo, c.HomePhone, c.MobilePhone, c.OfficePhone,
         c.IsActive, c.IsKeyContact, c.IsPurchaseOrderContact, c.AddressID, c.Notes,
         CONCAT_WS(', ', NULLIF(a.Address1, ''), NULLIF(a.Town, ''), NULLIF(a.Postcode, '')) AS ShortAddress
  FROM Contact c
  LEFT JOIN Title t ON t.TitleID = c.TitleID
  LEFT JOIN Address a ON a.AddressID = c.AddressID
  WHERE (ClientID IS NULL OR c.ClientID = ClientID)
    AND (ContactID IS NULL OR c.ContactID = ContactID)
    AND (COALESCE(IsActive, 0) = 0 OR c.IsActive = 1)
    AND (SupplierID IS NULL OR c.SupplierID = SupplierID)
  ORDER BY c.LastName, c.FirstName;
END$$

CREATE PROCEDURE usp_SaveContact(IN AddressID INT, IN ClientID INT, INOUT ContactID INT, IN Department VARCHAR(100), IN EmailAddress VARCHAR(200), IN FaxNo VARCHAR(50), IN FirstName VARCHAR(100), IN HomePhone VARCHAR(50), IN IsActive TINYINT(1), IN IsKeyContact TINYINT(1), IN IsPurchaseOrderContact TINYINT(1), IN LastName VARCHAR(100), IN MobilePhone VARCHAR(50), IN Notes TEXT, IN OfficePhone VARCHAR(50), IN Position VARCHAR(100), IN SupplierID INT, IN TitleID INT)
BEGIN
  IF TRIM(CONCAT(COALESCE(FirstName, ''), COALESCE(LastName, ''))) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A First Name or Last Name is required';
  END IF;
  IF (ClientID IS NULL) = (SupplierID IS NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Contact belongs to either a Client or a Supplier';
  END IF;
  IF COALESCE(ContactID, 0) = 0 THEN
    INSERT INTO Contact (ClientID, SupplierID, TitleID, FirstName, LastName, Position, Department, EmailAddress, FaxNo,
                         HomePhone, MobilePhone, OfficePhone, IsActive, IsKeyContact, IsPurchaseOrderContact, AddressID, Notes)
    VALUES (ClientID, SupplierID, TitleID, FirstName, LastName, Position, Department, EmailAddress, FaxNo,
            HomePhone, MobilePhone, OfficePhone, COALESCE(IsActive, 1), COALESCE(IsKeyContact, 0),
            COALESCE(IsPurchaseOrderContact, 0), AddressID, Notes);
    SET ContactID = LAST_INSERT_ID();
  ELSE
    UPDATE Contact c SET c.ClientID = ClientID, c.SupplierID = SupplierID, c.TitleID = TitleID, c.FirstName = FirstName,
      c.LastName = LastName, c.Position = Position, c.Department = Department, c.EmailAddress = EmailAddress,
      c.FaxNo = FaxNo, c.HomePhone = HomePhone, c.MobilePhone = MobilePhone, c.OfficePhone = OfficePhone,
      c.IsActive = COALESCE(IsActive, 1), c.IsKeyContact = COALESCE(IsKeyContact, 0),
      c.IsPurchaseOrderContact = COALESCE(IsPurchaseOrderContact, 0), c.AddressID = AddressID, c.Notes = Notes
    WHERE c.ContactID = ContactID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteContact(IN ContactID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Quote q WHERE q.ClientContactID = ContactID) OR EXISTS (SELECT 1 FROM Job j WHERE j.ClientContactID = ContactID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Contact is used on Quotes or Jobs and cannot be deleted';
  END IF;
  UPDATE ContactLog cl SET cl.ContactID = NULL WHERE cl.ContactID = ContactID;
  DELETE FROM Contact WHERE Contact.ContactID = ContactID;
END$$

CREATE PROCEDURE usp_GetContact_SimpleList(IN ClientID INT, IN ContactID INT, IN IsActive TINYINT(1), IN SupplierID INT)
BEGIN
  SELECT c.ContactID, c.ClientID, c.SupplierID, CONCAT_WS(' ', c.FirstName, c.LastName) AS ContactShortName,
         c.EmailAddress, c.IsActive
  FROM Contact c
  WHERE (ClientID IS NULL OR c.ClientID = ClientID)
    AND (ContactID IS NULL OR c.ContactID = ContactID)
    AND (COALESCE(IsActive, 0) = 0 OR c.IsActive = 1)
    AND (SupplierID IS NULL OR c.SupplierID = SupplierID)
  ORDER BY c.FirstName, c.LastName;
END$$

-- ---------------------------------------------------------------- ContactLog and actions
CREATE PROCEDURE usp_GetActionPriority()
BEGIN
  SELECT ap.ActionPriorityID, ap.ActionPriorityName FROM ActionPriority ap ORDER BY ap.ActionPriorityID;
END$$

CREATE PROCEDURE usp_GetActionFilter()
BEGIN
  SELECT af.ActionFilterID, af.ActionFilterName FROM ActionFilter af ORDER BY af.ActionFilterID;
END$$

CREATE PROCEDURE usp_GetContactLog(IN ClientID INT, IN ContactID INT, IN ContactLogID INT, IN SupplierID INT)
BEGIN
  SELECT cl.ContactLogID, cl.ClientID, c.ClientName, cl.SupplierID, s.SupplierName, cl.ContactID,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS ContactName, cl.Subject, cl.Notes,
         cl.ActionByUID, ab.UserInitials AS ActionByUserInitials, cl.ActionDate, cl.ActionPriorityID, ap.ActionPriorityName,
         cl.AddedByUID, ad.UserInitials AS AddedByUserInitials, cl.AddedDateTime, cl.CompletedByUID, cl.CompletedDateTime,
         CASE WHEN cl.CompletedDateTime IS NOT NULL THEN 'Completed' WHEN cl.ActionDate IS NULL THEN 'No Action'
              WHEN cl.ActionDate < CURDATE() THEN 'Overdue' WHEN cl.ActionDate = CURDATE() THEN 'Due Today' ELSE 'Open' END AS ContactLogStatusName,
         CASE WHEN cl.CompletedDateTime IS NOT NULL THEN 1 WHEN cl.ActionDate IS NULL THEN 6
              WHEN cl.ActionDate < CURDATE() THEN 3 WHEN cl.ActionDate = CURDATE() THEN 2 ELSE 6 END AS TrafficLightID
  FROM ContactLog cl
  LEFT JOIN Client c ON c.ClientID = cl.ClientID
  LEFT JOIN Supplier s ON s.SupplierID = cl.SupplierID
  LEFT JOIN Contact ct ON ct.ContactID = cl.ContactID
  LEFT JOIN ActionPriority ap ON ap.ActionPriorityID = cl.ActionPriorityID
  LEFT JOIN DBUser ab ON ab.DBUserID = cl.ActionByUID
  LEFT JOIN DBUser ad ON ad.DBUserID = cl.AddedByUID
  WHERE (ClientID IS NULL OR cl.ClientID = ClientID)
    AND (ContactID IS NULL OR cl.ContactID = ContactID)
    AND (ContactLogID IS NULL OR cl.ContactLogID = ContactLogID)
    AND (SupplierID IS NULL OR cl.SupplierID = SupplierID)
  ORDER BY cl.AddedDateTime DESC;
END$$

CREATE PROCEDURE usp_Get_ContactLog(IN ClientID INT, IN ContactID INT, IN ContactLogID INT, IN SupplierID INT)
BEGIN
  CALL usp_GetContactLog(ClientID, ContactID, ContactLogID, SupplierID);
END$$

CREATE PROCEDURE usp_DeleteContactLog(IN ContactLogID INT)
BEGIN
  DELETE FROM ContactLog WHERE ContactLog.ContactLogID = ContactLogID;
END$$

CREATE PROCEDURE usp_SaveContactLog_Client(IN ActionByUID INT, IN ActionDate DATE, IN ActionPriorityID INT, IN AddedByUID INT, IN AddedDateTime DATETIME, IN ClientID INT, IN CompletedByUID INT, IN CompletedDateTime DATETIME, IN ContactID INT, INOUT ContactLogID INT, IN Notes TEXT, IN Subject VARCHAR(200))
BEGIN
  IF ClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Client is required';
  END IF;
  IF TRIM(COALESCE(Subject, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Subject is required';
  END IF;
  IF ActionDate IS NOT NULL AND ActionByUID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Action By is required when an Action Date is given';
  END IF;
  IF COALESCE(ContactLogID, 0) = 0 THEN
    INSERT INTO ContactLog (ClientID, ContactID, Subject, Notes, ActionByUID, ActionDate, ActionPriorityID,
                            AddedByUID, AddedDateTime, CompletedByUID, CompletedDateTime)
    VALUES (ClientID, ContactID, Subject, Notes, ActionByUID, ActionDate, ActionPriorityID,
            COALESCE(AddedByUID, fn_CurrentDBUserID()), COALESCE(AddedDateTime, NOW()), CompletedByUID, CompletedDateTime);
    SET ContactLogID = LAST_INSERT_ID();
  ELSE
    UPDATE ContactLog cl SET cl.ClientID = ClientID, cl.ContactID = ContactID, cl.Subject = Subject, cl.Notes = Notes,
      cl.ActionByUID = ActionByUID, cl.ActionDate = ActionDate, cl.ActionPriorityID = ActionPriorityID,
      cl.CompletedByUID = CompletedByUID, cl.CompletedDateTime = CompletedDateTime
    WHERE cl.ContactLogID = ContactLogID;
  END IF;
END$$

CREATE PROCEDURE usp_SaveContactLog_Supplier(IN ActionByUID INT, IN ActionDate DATE, IN ActionPriorityID INT, IN AddedByUID INT, IN AddedDateTime DATETIME, IN CompletedByUID INT, IN CompletedDateTime DATETIME, IN ContactID INT, INOUT ContactLogID INT, IN Notes TEXT, IN Subject VARCHAR(200), IN SupplierID INT)
BEGIN
  IF SupplierID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Supplier is required';
  END IF;
  IF TRIM(COALESCE(Subject, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Subject is required';
  END IF;
  IF ActionDate IS NOT NULL AND ActionByUID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Action By is required when an Action Date is given';
  END IF;
  IF COALESCE(ContactLogID, 0) = 0 THEN
    INSERT INTO ContactLog (SupplierID, ContactID, Subject, Notes, ActionByUID, ActionDate, ActionPriorityID,
                            AddedByUID, AddedDateTime, CompletedByUID, CompletedDateTime)
    VALUES (SupplierID, ContactID, Subject, Notes, ActionByUID, ActionDate, ActionPriorityID,
            COALESCE(AddedByUID, fn_CurrentDBUserID()), COALESCE(AddedDateTime, NOW()), CompletedByUID, CompletedDateTime);
    SET ContactLogID = LAST_INSERT_ID();
  ELSE
    UPDATE ContactLog cl SET cl.SupplierID = SupplierID, cl.ContactID = ContactID, cl.Subject = Subject, cl.Notes = Notes,
      cl.ActionByUID = ActionByUID, cl.ActionDate = ActionDate, cl.ActionPriorityID = ActionPriorityID,
      cl.CompletedByUID = CompletedByUID, cl.CompletedDateTime = CompletedDateTime
    WHERE cl.ContactLogID = ContactLogID;
  END IF;
END$$

-- Open actions (not completed) due within the filter's period: today, 7 days, 30 days or all.
CREATE PROCEDURE usp_GetContactLog_ActionList(IN ActionByUID INT, IN ActionFilterID INT, IN ClientID INT, IN Subject VARCHAR(200), IN SupplierID INT)
BEGIN
  SELECT cl.ContactLogID, cl.ClientID, cl.SupplierID, ufn_ToBit(cl.ClientID IS NOT NULL) AS IsClient,
         ufn_ToBit(cl.SupplierID IS NOT NULL) AS IsSupplier, COALESCE(c.ClientName, s.SupplierName) AS CompanyName,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS ContactName, cl.Subject, cl.ActionByUID,
         ab.UserInitials AS ActionByUserInitials, cl.ActionDate, ap.ActionPriorityName, cl.AddedDateTime,
         ad.DisplayName AS AddedByUserDisplayName, ActionFilterID AS ActionFilterID,
         CASE WHEN cl.ActionDate < CURDATE() THEN 'Overdue' WHEN cl.ActionDate = CURDATE() THEN 'Due Today' ELSE 'Open' END AS ContactLogStatusName,
         CASE WHEN cl.ActionDate < CURDATE() THEN 3 WHEN cl.ActionDate = CURDATE() THEN 2 ELSE 6 END AS TrafficLightID
  FROM ContactLog cl
  LEFT JOIN Client c ON c.ClientID = cl.ClientID
  LEFT JOIN Supplier s ON s.SupplierID = cl.SupplierID
  LEFT JOIN Contact ct ON ct.ContactID = cl.ContactID
  LEFT JOIN ActionPriority ap ON ap.ActionPriorityID = cl.ActionPriorityID
  LEFT JOIN DBUser ab ON ab.DBUserID = cl.ActionByUID
  LEFT JOIN DBUser ad ON ad.DBUserID = cl.AddedByUID
  LEFT JOIN ActionFilter af ON af.ActionFilterID = ActionFilterID
  WHERE cl.CompletedDateTime IS NULL AND cl.ActionDate IS NOT NULL
    AND (af.DaysAhead IS NULL OR cl.ActionDate <= DATE_ADD(CURDATE(), INTERVAL af.DaysAhead DAY))
    AND (ActionByUID IS NULL OR cl.ActionByUID = ActionByUID)
    AND (ClientID IS NULL OR cl.ClientID = ClientID)
    AND (SupplierID IS NULL OR cl.SupplierID = SupplierID)
    AND (COALESCE(Subject, '') = '' OR cl.Subject LIKE CONCAT('%', Subject, '%'))
  ORDER BY cl.ActionDate, cl.ActionPriorityID;
END$$

-- The number of the session user's open actions due today or earlier.
CREATE PROCEDURE usp_GetContactLog_ActionCount()
BEGIN
  SELECT ufn_ToInt(COUNT(*)) AS ContactLogCount
  FROM ContactLog cl
  WHERE cl.CompletedDateTime IS NULL AND cl.ActionDate <= CURDATE() AND cl.ActionByUID = fn_CurrentDBUserID();
END$$

-- How a purchase order may go out: by e-mail only where the supplier has an e-mail contact.
CREATE PROCEDURE usp_GetCommType_ByPurchaseOrder(IN PurchaseOrderID INT)
BEGIN
  SELECT ct.CommTypeID, ct.CommTypeName, PurchaseOrderID AS PurchaseOrderID
  FROM CommType ct
  WHERE ct.CommTypeID = 2
     OR EXISTS (SELECT 1 FROM PurchaseOrder po JOIN Contact c ON c.SupplierID = po.SupplierID
                WHERE po.PurchaseOrderID = PurchaseOrderID AND c.IsActive = 1 AND COALESCE(c.EmailAddress, '') <> '')
  ORDER BY ct.CommTypeID;
END$$

CREATE PROCEDURE usp_GetWebsiteAction()
BEGIN
  SELECT w.IsWebsiteOffline, w.AddedDateTime, u.DisplayName AS AddedByUserDisplayName
  FROM WebsiteAction w LEFT JOIN DBUser u ON u.DBUserID = w.AddedByUID
  ORDER BY w.WebsiteActionID DESC LIMIT 1;
END$$

-- ---------------------------------------------------------------- EndClient
CREATE PROCEDURE usp_GetEndClient(IN IsActive TINYINT(1))
BEGIN
  SELECT e.EndClientID, e.EndClientName, e.IsActive
  FROM EndClient e
  WHERE (COALESCE(IsActive, 0) = 0 OR e.IsActive = 1)
  ORDER BY e.EndClientName;
END$$

CREATE PROCEDURE usp_SaveEndClient(INOUT EndClientID INT, IN EndClientName VARCHAR(200), IN IsActive TINYINT(1))
BEGIN
  IF TRIM(COALESCE(EndClientName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*End Client Name is required';
  END IF;
  IF COALESCE(EndClientID, 0) = 0 THEN
    INSERT INTO EndClient (EndClientName, IsActive) VALUES (EndClientName, COALESCE(IsActive, 1));
    SET EndClientID = LAST_INSERT_ID();
  ELSE
    UPDATE EndClient e SET e.EndClientName = EndClientName, e.IsActive = COALESCE(IsActive, 1) WHERE e.EndClientID = EndClientID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteEndClient(IN EndClientID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Quote q WHERE q.EndClientID = EndClientID) OR EXISTS (SELECT 1 FROM Job j WHERE j.EndClientID = EndClientID)
     OR EXISTS (SELECT 1 FROM Product p WHERE p.EndClientID = EndClientID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This End Client is in use and cannot be deleted';
  END IF;
  DELETE FROM EndClient WHERE EndClient.EndClientID = EndClientID;
END$$

-- ---------------------------------------------------------------- Quote
CREATE PROCEDURE usp_GetQuoteStatus()
BEGIN
  SELECT qs.QuoteStatusID, qs.QuoteStatusName FROM QuoteStatus qs ORDER BY qs.QuoteStatusID;
END$$

CREATE PROCEDURE usp_GetQuote(IN QuoteID INT)
BEGIN
  SELECT q.QuoteID, q.QuoteNo, q.VersionNo, ufn_QuoteNoText(q.QuoteNo, q.VersionNo) AS QuoteNoText,
         CONCAT(ufn_QuoteNoText(q.QuoteNo, q.VersionNo), COALESCE(CONCAT(' - ', c.ClientName), '')) AS QuoteFullName,
         q.QuoteDate, q.QuoteStatusID, qs.QuoteStatusName, q.ClientID, c.ClientName, q.ClientContactID,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS ClientContactName, ct.EmailAddress,
         q.EndClientID, q.QuoteByUID, q.BuildTypeID, q.CabTypeID, q.ManufacturerID, q.VehicleModelID, q.ProductionYear,
         q.NoOfAxles, q.GVW, q.VehicleHeight, q.VehicleLength, q.VehicleWidth,
         q.HeightDimensionTypeID, q.LengthDimensionTypeID, q.WidthDimensionTypeID, q.VehicleQty,
         q.IVAPrice, q.TotalExcVAT, q.Notes, q.AdditionalNotes, q.FileLocation, q.IsSent, q.SentDateTime,
         q.AddedDateTime, u.DisplayName AS AddedByUserDisplayName,
         ufn_ToBit(NOT EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = q.QuoteID)) AS NotHasJob,
         ufn_ToInt((SELECT COUNT(*) FROM QuoteItem x WHERE x.QuoteID = q.QuoteID)) AS QuoteItemCount,
         ufn_ToInt((SELECT COUNT(*) FROM QuoteOption x WHERE x.QuoteID = q.QuoteID)) AS QuoteOptionCount,
         CASE q.QuoteStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 3 WHEN 5 THEN 7 END AS TrafficLightID
  FROM Quote q
  JOIN QuoteStatus qs ON qs.QuoteStatusID = q.QuoteStatusID
  LEFT JOIN Client c ON c.ClientID = q.ClientID
  LEFT JOIN Contact ct ON ct.ContactID = q.ClientContactID
  LEFT JOIN DBUser u ON u.DBUserID = q.AddedByUID
  WHERE (QuoteID IS NULL OR q.QuoteID = QuoteID)
  ORDER BY q.QuoteNo DESC, q.VersionNo DESC;
END$$

CREATE PROCEDURE usp_SaveQuote(IN AdditionalNotes TEXT, IN BuildTypeID INT, IN CabTypeID INT, IN ClientContactID INT, IN ClientID INT, IN EndClientID INT, IN FileLocation VARCHAR(500), IN GVW DECIMAL(18,4), IN HeightDimensionTypeID INT, IN IVAPrice DECIMAL(19,4), IN LengthDimensionTypeID INT, IN ManufacturerID INT, IN NoOfAxles INT, IN Notes TEXT, IN ProductionYear INT, IN QuoteByUID INT, IN QuoteDate DATE, INOUT QuoteID INT, IN TotalExcVAT DECIMAL(19,4), IN VehicleHeight DECIMAL(18,4), IN VehicleLength DECIMAL(18,4), IN VehicleModelID INT, IN VehicleQty INT, IN VehicleWidth DECIMAL(18,4), IN WidthDimensionTypeID INT)
BEGIN
  IF ClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Client is required';
  END IF;
  IF ClientContactID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM Contact c WHERE c.ContactID = ClientContactID AND c.ClientID = ClientID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Contact does not belong to the Client';
  END IF;
  IF COALESCE(QuoteID, 0) = 0 THEN
    INSERT INTO Quote (QuoteNo, VersionNo, QuoteDate, QuoteStatusID, ClientID, ClientContactID, EndClientID, QuoteByUID,
                       BuildTypeID, CabTypeID, ManufacturerID, VehicleModelID, ProductionYear, NoOfAxles, GVW,
                       VehicleHeight, VehicleLength, VehicleWidth, HeightDimensionTypeID, LengthDimensionTypeID,
                       WidthDimensionTypeID, VehicleQty, IVAPrice, TotalExcVAT, Notes, AdditionalNotes, FileLocation, AddedByUID)
    SELECT COALESCE(MAX(x.QuoteNo), 0) + 1, 1, COALESCE(QuoteDate, CURDATE()), 1, ClientID, ClientContactID, EndClientID, QuoteByUID,
           BuildTypeID, CabTypeID, ManufacturerID, VehicleModelID, ProductionYear, NoOfAxles, GVW,
           VehicleHeight, VehicleLength, VehicleWidth, HeightDimensionTypeID, LengthDimensionTypeID,
           WidthDimensionTypeID, VehicleQty, IVAPrice, TotalExcVAT, Notes, AdditionalNotes, FileLocation, fn_CurrentDBUserID()
    FROM Quote x;
    SET QuoteID = LAST_INSERT_ID();
  ELSE
    IF EXISTS (SELECT 1 FROM Quote q WHERE q.QuoteID = QuoteID AND q.QuoteStatusID = 5) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A cancelled Quote cannot be changed';
    END IF;
    UPDATE Quote q SET q.QuoteDate = COALESCE(QuoteDate, q.QuoteDate), q.ClientID = ClientID, q.ClientContactID = ClientContactID,
      q.EndClientID = EndClientID, q.QuoteByUID = QuoteByUID, q.BuildTypeID = BuildTypeID, q.CabTypeID = CabTypeID,
      q.ManufacturerID = ManufacturerID, q.VehicleModelID = VehicleModelID, q.ProductionYear = ProductionYear,
      q.NoOfAxles = NoOfAxles, q.GVW = GVW, q.VehicleHeight = VehicleHeight, q.VehicleLength = VehicleLength,
      q.VehicleWidth = VehicleWidth, q.HeightDimensionTypeID = HeightDimensionTypeID,
      q.LengthDimensionTypeID = LengthDimensionTypeID, q.WidthDimensionTypeID = WidthDimensionTypeID,
      q.VehicleQty = VehicleQty, q.IVAPrice = IVAPrice, q.TotalExcVAT = TotalExcVAT, q.Notes = Notes,
      q.AdditionalNotes = AdditionalNotes, q.FileLocation = FileLocation
    WHERE q.QuoteID = QuoteID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteQuote(IN QuoteID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Quote has a Job and cannot be deleted';
  END IF;
  DELETE FROM QuoteItem WHERE QuoteItem.QuoteID = QuoteID;
  DELETE FROM QuoteOption WHERE QuoteOption.QuoteID = QuoteID;
  DELETE FROM Quote WHERE Quote.QuoteID = QuoteID;
END$$

CREATE PROCEDURE usp_GetQuote_List(IN QuoteDateFrom DATE, IN QuoteDateTo DATE, IN BuildTypeID INT, IN CabTypeID INT, IN ClientID INT, IN EndClientID INT, IN ManufacturerID INT, IN ProductionYear INT, IN QuoteByUID INT, IN QuoteNo INT, IN QuoteStatusID INT, IN VehicleModelID INT)
BEGIN
  SELECT q.QuoteID, q.QuoteNo, q.VersionNo, q.QuoteDate, q.QuoteStatusID, qs.QuoteStatusName, q.ClientID, c.ClientName,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS ClientContactName, q.EndClientID, q.BuildTypeID, q.CabTypeID,
         q.ManufacturerID, q.VehicleModelID, q.ProductionYear, q.QuoteByUID, u.DisplayName AS QuoteByUserDisplayName,
         q.TotalExcVAT, ufn_ToBit(q.QuoteStatusID IN (1, 2)) AS IsActive,
         CASE q.QuoteStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 3 WHEN 5 THEN 7 END AS TrafficLightID
  FROM Quote q
  JOIN QuoteStatus qs ON qs.QuoteStatusID = q.QuoteStatusID
  LEFT JOIN Client c ON c.ClientID = q.ClientID
  LEFT JOIN Contact ct ON ct.ContactID = q.ClientContactID
  LEFT JOIN DBUser u ON u.DBUserID = q.QuoteByUID
  WHERE (QuoteDateFrom IS NULL OR q.QuoteDate >= QuoteDateFrom)
    AND (QuoteDateTo IS NULL OR q.QuoteDate <= QuoteDateTo)
    AND (BuildTypeID IS NULL OR q.BuildTypeID = BuildTypeID)
    AND (CabTypeID IS NULL OR q.CabTypeID = CabTypeID)
    AND (ClientID IS NULL OR q.ClientID = ClientID)
    AND (EndClientID IS NULL OR q.EndClientID = EndClientID)
    AND (ManufacturerID IS NULL OR q.ManufacturerID = ManufacturerID)
    AND (ProductionYear IS NULL OR q.ProductionYear = ProductionYear)
    AND (QuoteByUID IS NULL OR q.QuoteByUID = QuoteByUID)
    AND (QuoteNo IS NULL OR q.QuoteNo = QuoteNo)
    AND (QuoteStatusID IS NULL OR q.QuoteStatusID = QuoteStatusID OR (QuoteStatusID = -1 AND q.QuoteStatusID IN (1, 2)))
    AND (VehicleModelID IS NULL OR q.VehicleModelID = VehicleModelID)
  ORDER BY q.QuoteNo DESC, q.VersionNo DESC;
END$$

CREATE PROCEDURE usp_GetQuote_Search(IN DBSearchText VARCHAR(200), IN IsActive TINYINT(1), IN QuoteID INT, IN ClientID INT)
BEGIN
  SELECT q.QuoteID, q.ClientID, c.ClientName,
         CONCAT(ufn_QuoteNoText(q.QuoteNo, q.VersionNo), COALESCE(CONCAT(' - ', c.ClientName), '')) AS QuoteNoText,
         qs.QuoteStatusName, ufn_ToBit(q.QuoteStatusID IN (1, 2)) AS IsActive,
         CASE q.QuoteStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 3 WHEN 5 THEN 7 END AS TrafficLightID
  FROM Quote q
  JOIN QuoteStatus qs ON qs.QuoteStatusID = q.QuoteStatusID
  LEFT JOIN Client c ON c.ClientID = q.ClientID
  WHERE (COALESCE(IsActive, 0) = 0 OR q.QuoteStatusID IN (1, 2))
    AND (QuoteID IS NULL OR q.QuoteID = QuoteID)
    AND (ClientID IS NULL OR q.ClientID = ClientID)
    AND (COALESCE(DBSearchText, '') = '' OR c.ClientName LIKE CONCAT('%', DBSearchText, '%')
         OR ufn_QuoteNoText(q.QuoteNo, q.VersionNo) LIKE CONCAT('%', DBSearchText, '%') OR CAST(q.QuoteNo AS CHAR) = DBSearchText)
  ORDER BY q.QuoteNo DESC, q.VersionNo DESC;
END$$

CREATE PROCEDURE usp_GetQuote_Editor(IN QuoteID INT)
BEGIN
  SELECT q.QuoteID, q.ClientID, q.ClientContactID, q.QuoteByUID, q.QuoteDate, q.QuoteNo, q.VersionNo,
         CONCAT(ufn_QuoteNoText(q.QuoteNo, q.VersionNo), COALESCE(CONCAT(' - ', c.ClientName), '')) AS QuoteFullName
  FROM Quote q LEFT JOIN Client c ON c.ClientID = q.ClientID
  WHERE (QuoteID IS NULL OR q.QuoteID = QuoteID);
END$$

CREATE PROCEDURE usp_GetQuote_Report(IN QuoteID INT)
BEGIN
  SELECT q.QuoteID, q.QuoteNo, q.VersionNo, ufn_QuoteNoText(q.QuoteNo, q.VersionNo) AS QuoteNoText, q.QuoteDate,
         CONCAT_WS(' ', t.TitleName, ct.FirstName, ct.LastName) AS QuoteContactName,
         CONCAT_WS('\n', c.ClientName, NULLIF(a.Address1, ''), NULLIF(a.Address2, ''), NULLIF(a.Address3, ''),
                   NULLIF(a.Town, ''), NULLIF(a.County, ''), NULLIF(a.Postcode, '')) AS FullAddress,
         e.EndClientName, bt.BuildTypeName, cb.CabTypeName, m.ManufacturerName, vm.VehicleModelName, q.ProductionYear,
         q.NoOfAxles, q.GVW, q.VehicleHeight, q.VehicleLength, q.VehicleWidth,
         ufn_DimensionText(q.VehicleHeight, q.HeightDimensionTypeID) AS VehicleHeightText,
         ufn_DimensionText(q.VehicleLength, q.LengthDimensionTypeID) AS VehicleLengthText,
         ufn_DimensionText(q.VehicleWidth, q.WidthDimensionTypeID) AS VehicleWidthText,
         q.VehicleQty, q.IVAPrice, q.TotalExcVAT, u.DisplayName AS QuoteByUserDisplayName, u.UserSignature
  FROM Quote q
  LEFT JOIN Client c ON c.ClientID = q.ClientID
  LEFT JOIN Address a ON a.AddressID = c.MainAddressID
  LEFT JOIN Contact ct ON ct.ContactID = q.ClientContactID
  LEFT JOIN Title t ON t.TitleID = ct.TitleID
  LEFT JOIN EndClient e ON e.EndClientID = q.EndClientID
  LEFT JOIN BuildType bt ON bt.BuildTypeID = q.BuildTypeID
  LEFT JOIN CabType cb ON cb.CabTypeID = q.CabTypeID
  LEFT JOIN Manufacturer m ON m.ManufacturerID = q.ManufacturerID
  LEFT JOIN VehicleModel vm ON vm.VehicleModelID = q.VehicleModelID
  LEFT JOIN DBUser u ON u.DBUserID = q.QuoteByUID
  WHERE q.QuoteID = QuoteID;
END$$

-- Sets a quote's status; without one it follows from the quote: accepted once it has a job,
-- sent once sent, else new. A rejected or cancelled quote keeps its status.
CREATE PROCEDURE usp_ProcessQuote_SetStatus(IN QuoteID INT, IN QuoteStatusID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Quote q WHERE q.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Quote was not found';
  END IF;
  IF QuoteStatusID IS NOT NULL THEN
    IF QuoteStatusID IN (1, 2, 4) AND EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = QuoteID) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Quote has a Job and is accepted';
    END IF;
    UPDATE Quote q SET q.QuoteStatusID = QuoteStatusID WHERE q.QuoteID = QuoteID;
  ELSE
    UPDATE Quote q SET q.QuoteStatusID = CASE
        WHEN EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = q.QuoteID) THEN 3
        WHEN q.QuoteStatusID IN (4, 5) THEN q.QuoteStatusID
        WHEN q.IsSent = 1 THEN 2 ELSE 1 END
    WHERE q.QuoteID = QuoteID;
  END IF;
END$$

CREATE PROCEDURE usp_ProcessQuote_MarkAsSent(IN QuoteID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Quote q WHERE q.QuoteID = QuoteID AND q.QuoteStatusID = 5) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A cancelled Quote cannot be sent';
  END IF;
  UPDATE Quote q SET q.IsSent = 1, q.SentDateTime = NOW() WHERE q.QuoteID = QuoteID;
END$$

CREATE PROCEDURE usp_ProcessQuote_Cancel(INOUT QuoteID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Quote q WHERE q.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Quote was not found';
  END IF;
  IF EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Quote has a Job and cannot be cancelled';
  END IF;
  UPDATE Quote q SET q.QuoteStatusID = 5 WHERE q.QuoteID = QuoteID;
END$$

-- Copies a quote with its items and options: as a new quote number, or as the next version of
-- the same number.
CREATE PROCEDURE usp_ProcessQuote_Copy(IN ClientContactID INT, IN ClientID INT, IN IsNewQuoteNo TINYINT(1), INOUT NewQuoteID INT, IN QuoteByUID INT, IN QuoteDate DATE, IN QuoteID INT)
BEGIN
  DECLARE v_QuoteNo INT; DECLARE v_VersionNo INT;
  IF NOT EXISTS (SELECT 1 FROM Quote q WHERE q.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Quote to copy was not found';
  END IF;
  IF ClientContactID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM Contact c WHERE c.ContactID = ClientContactID
        AND c.ClientID = COALESCE(ClientID, (SELECT q.ClientID FROM Quote q WHERE q.QuoteID = QuoteID))) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Contact does not belong to the Client';
  END IF;
  IF COALESCE(IsNewQuoteNo, 0) = 1 THEN
    SELECT COALESCE(MAX(q.QuoteNo), 0) + 1 INTO v_QuoteNo FROM Quote q;
    SET v_VersionNo = 1;
  ELSE
    SELECT q.QuoteNo INTO v_QuoteNo FROM Quote q WHERE q.QuoteID = QuoteID;
    SELECT MAX(q.VersionNo) + 1 INTO v_VersionNo FROM Quote q WHERE q.QuoteNo = v_QuoteNo;
  END IF;
  INSERT INTO Quote (QuoteNo, VersionNo, QuoteDate, QuoteStatusID, ClientID, ClientContactID, EndClientID, QuoteByUID,
                     BuildTypeID, CabTypeID, ManufacturerID, VehicleModelID, ProductionYear, NoOfAxles, GVW,
                     VehicleHeight, VehicleLength, VehicleWidth, HeightDimensionTypeID, LengthDimensionTypeID,
                     WidthDimensionTypeID, VehicleQty, IVAPrice, TotalExcVAT, Notes, AdditionalNotes, FileLocation, AddedByUID)
  SELECT v_QuoteNo, v_VersionNo, COALESCE(QuoteDate, CURDATE()), 1, COALESCE(ClientID, q.ClientID),
         CASE WHEN ClientID IS NULL OR ClientID = q.ClientID THEN COALESCE(ClientContactID, q.ClientContactID) ELSE ClientContactID END,
         q.EndClientID, COALESCE(QuoteByUID, q.QuoteByUID), q.BuildTypeID, q.CabTypeID, q.ManufacturerID, q.VehicleModelID,
         q.ProductionYear, q.NoOfAxles, q.GVW, q.VehicleHeight, q.VehicleLength, q.VehicleWidth, q.HeightDimensionTypeID,
         q.LengthDimensionTypeID, q.WidthDimensionTypeID, q.VehicleQty, q.IVAPrice, q.TotalExcVAT, q.Notes,
         q.AdditionalNotes, q.FileLocation, fn_CurrentDBUserID()
  FROM Quote q WHERE q.QuoteID = QuoteID;
  SET NewQuoteID = LAST_INSERT_ID();
  INSERT INTO QuoteItem (QuoteID, ItemTypeID, Notes)
  SELECT NewQuoteID, qi.ItemTypeID, qi.Notes FROM QuoteItem qi WHERE qi.QuoteID = QuoteID ORDER BY qi.QuoteItemID;
  INSERT INTO QuoteOption (QuoteID, OptionNo, Notes, PriceExcVAT, IsConfirmed)
  SELECT NewQuoteID, qo.OptionNo, qo.Notes, qo.PriceExcVAT, 0 FROM QuoteOption qo WHERE qo.QuoteID = QuoteID ORDER BY qo.OptionNo;
END$$

CREATE PROCEDURE usp_GetQuoteItem(IN QuoteID INT)
BEGIN
  SELECT qi.QuoteItemID, qi.QuoteID, qi.ItemTypeID, it.ItemTypeName, qi.Notes
  FROM QuoteItem qi LEFT JOIN ItemType it ON it.ItemTypeID = qi.ItemTypeID
  WHERE (QuoteID IS NULL OR qi.QuoteID = QuoteID)
  ORDER BY it.SortOrder, qi.QuoteItemID;
END$$

CREATE PROCEDURE usp_SaveQuoteItem(IN ItemTypeID INT, IN Notes TEXT, IN QuoteID INT, INOUT QuoteItemID INT)
BEGIN
  IF ItemTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Item Type is required';
  END IF;
  IF COALESCE(QuoteItemID, 0) = 0 THEN
    INSERT INTO QuoteItem (QuoteID, ItemTypeID, Notes) VALUES (QuoteID, ItemTypeID, Notes);
    SET QuoteItemID = LAST_INSERT_ID();
  ELSE
    UPDATE QuoteItem qi SET qi.ItemTypeID = ItemTypeID, qi.Notes = Notes WHERE qi.QuoteItemID = QuoteItemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteQuoteItem(IN QuoteItemID INT)
BEGIN
  DELETE FROM QuoteItem WHERE QuoteItem.QuoteItemID = QuoteItemID;
END$$

CREATE PROCEDURE usp_GetQuoteItem_Report(IN QuoteID INT)
BEGIN
  SELECT qi.QuoteID, it.ItemTypeName, qi.Notes
  FROM QuoteItem qi LEFT JOIN ItemType it ON it.ItemTypeID = qi.ItemTypeID
  WHERE qi.QuoteID = QuoteID
  ORDER BY it.SortOrder, qi.QuoteItemID;
END$$

CREATE PROCEDURE usp_GetQuoteOption(IN QuoteID INT)
BEGIN
  SELECT qo.QuoteOptionID, qo.QuoteID, qo.OptionNo, qo.Notes, qo.PriceExcVAT, qo.IsConfirmed
  FROM QuoteOption qo
  WHERE (QuoteID IS NULL OR qo.QuoteID = QuoteID)
  ORDER BY qo.OptionNo;
END$$

CREATE PROCEDURE usp_SaveQuoteOption(IN IsConfirmed TINYINT(1), IN Notes TEXT, IN PriceExcVAT DECIMAL(19,4), IN QuoteID INT, INOUT QuoteOptionID INT)
BEGIN
  IF COALESCE(QuoteOptionID, 0) = 0 THEN
    INSERT INTO QuoteOption (QuoteID, OptionNo, Notes, PriceExcVAT, IsConfirmed)
    SELECT QuoteID, COALESCE(MAX(x.OptionNo), 0) + 1, Notes, PriceExcVAT, COALESCE(IsConfirmed, 0)
    FROM QuoteOption x WHERE x.QuoteID = QuoteID;
    SET QuoteOptionID = LAST_INSERT_ID();
  ELSE
    UPDATE QuoteOption qo SET qo.Notes = Notes, qo.PriceExcVAT = PriceExcVAT, qo.IsConfirmed = COALESCE(IsConfirmed, 0)
    WHERE qo.QuoteOptionID = QuoteOptionID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteQuoteOption(IN QuoteOptionID INT)
BEGIN
  DELETE FROM QuoteOption WHERE QuoteOption.QuoteOptionID = QuoteOptionID;
END$$

DELIMITER ;
