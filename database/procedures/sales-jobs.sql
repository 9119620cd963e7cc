-- Procedures of the sales-jobs domain, named and with parameters as the DAL silos call them.
-- Uses ufn_ToBit / ufn_ToInt / ufn_StockQty / ufn_ProductCode (products-purchasing.sql) and
-- fn_CurrentDBUserID() (permissions.sql).
-- Statements that join a grouped derived table run with split_materialized off: with it on,
-- MariaDB 10.11 was seen to return no rows where there were some (pick list generation).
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

-- The number that ties a bill-of-materials total row (job, product, option) to the pick list
-- items under it in the grids (their ROWNO): the first of its bill-of-materials items' IDs.
CREATE FUNCTION ufn_BOMRowNo(p_JobID INT, p_ProductID INT, p_ProductOptionID INT)
RETURNS INT NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT MIN(i.JobProductItemID) FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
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

-- Quantity of a product (option) on order: outstanding on confirmed, sent or part-delivered orders.
CREATE FUNCTION ufn_OnOrderQty(p_ProductID INT, p_ProductOptionID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(GREATEST(l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty, 0)), 0)
        FROM PurchaseOrderLine l JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
        WHERE l.ProductID = p_ProductID AND l.ProductOptionID <=> p_ProductOptionID AND po.OrderStatusID IN (4, 5, 12))$$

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
BEGIN
  DECLARE v_Cost DECIMAL(19,4);
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  SELECT COALESCE(SUM(po.DeliveryExcVAT * x.JobValue / NULLIF(po.GoodsExcVAT, 0)), 0) INTO v_Cost
  FROM (SELECT l.PurchaseOrderID, SUM(sa.ItemQty * l.ItemPrice) AS JobValue
        FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
        WHERE sa.JobID = p_JobID GROUP BY l.PurchaseOrderID HAVING SUM(sa.ItemQty) > 0) x
  JOIN PurchaseOrder po ON po.PurchaseOrderID = x.PurchaseOrderID WHERE po.OrderStatusID <> 8;
  RETURN v_Cost;
END$$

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
  IF ClientID IS NOT NULL AND SupplierID IS NOT NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Contact belongs to either a Client or a Supplier, not both';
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

-- How a purchase order may go out: by e-mail only where the supplier has a purchase order
-- contact with an e-mail address (the recipients of usp_GetPurchaseOrder_RecipientList).
CREATE PROCEDURE usp_GetCommType_ByPurchaseOrder(IN PurchaseOrderID INT)
BEGIN
  SELECT ct.CommTypeID, ct.CommTypeName, PurchaseOrderID AS PurchaseOrderID
  FROM CommType ct
  WHERE ct.CommTypeID = 2
     OR EXISTS (SELECT 1 FROM PurchaseOrder po JOIN Contact c ON c.SupplierID = po.SupplierID
                WHERE po.PurchaseOrderID = PurchaseOrderID AND c.IsActive = 1 AND c.IsPurchaseOrderContact = 1
                  AND COALESCE(c.EmailAddress, '') <> '')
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
         CONCAT_WS('\r\n', c.ClientName, NULLIF(a.Address1, ''), NULLIF(a.Address2, ''), NULLIF(a.Address3, ''),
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
CREATE PROCEDURE usp_ProcessQuote_SetStatus(INOUT QuoteID INT, IN QuoteStatusID INT)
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

CREATE PROCEDURE usp_ProcessQuote_MarkAsSent(INOUT QuoteID INT)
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

DELIMITER $$

-- ---------------------------------------------------------------- Job
CREATE PROCEDURE usp_GetJobStatus()
BEGIN
  SELECT js.JobStatusID, js.JobStatusName FROM JobStatus js ORDER BY js.JobStatusID;
END$$

CREATE PROCEDURE usp_GetJob(IN JobID INT)
BEGIN
  SELECT j.JobID, j.JobNo, ufn_JobFullName(j.JobID) AS JobFullName, j.QuoteID,
         CASE WHEN q.QuoteID IS NOT NULL THEN ufn_QuoteNoText(q.QuoteNo, q.VersionNo) END AS QuoteNoText, q.TotalExcVAT AS QuotePrice,
         j.JobStatusID, js.JobStatusName, j.ClientID, c.ClientName, j.ClientContactID, j.EndClientID, e.EndClientName,
         j.JobByUID, j.BuildTypeID, bt.BuildTypeName, j.CabTypeID, j.ManufacturerID, m.ManufacturerName,
         j.VehicleModelID, vm.VehicleModelName, j.ProductionYear, j.NoOfAxles, j.GVW,
         j.VehicleHeight, j.VehicleLength, j.VehicleWidth, j.HeightDimensionTypeID, j.LengthDimensionTypeID, j.WidthDimensionTypeID,
         ufn_DimensionText(j.VehicleHeight, j.HeightDimensionTypeID) AS VehicleHeightText,
         ufn_DimensionText(j.VehicleLength, j.LengthDimensionTypeID) AS VehicleLengthText,
         ufn_DimensionText(j.VehicleWidth, j.WidthDimensionTypeID) AS VehicleWidthText,
         j.ChassisColour, j.ChassisNo, j.PORef, j.JobPrice, j.TotalOptionPriceExcVAT,
         j.IsNextJobBatch, j.IsReadyToPurchase, j.IsVehicleOnSite, j.StartDate, j.TargetCompletionDate, j.CompletionDate,
         j.Notes, j.AdditionalNotes, j.FileLocation, j.AddedDateTime, u.DisplayName AS AddedByUserDisplayName,
         ufn_ToBit(j.JobStatusID = 3) AS IsComplete, ufn_ToBit(j.JobStatusID <> 3) AS IsNotComplete,
         ufn_ToBit(j.JobStatusID = 4) AS IsCancelled,
         ufn_ToInt((SELECT COUNT(*) FROM JobItem x WHERE x.JobID = j.JobID)) AS JobItemCount,
         ufn_ToInt((SELECT COUNT(*) FROM JobOption x WHERE x.JobID = j.JobID)) AS JobOptionCount,
         (SELECT pl.ProductionListID FROM ProductionList pl WHERE pl.JobID = j.JobID AND pl.ProductionListStatusID = 1
          ORDER BY pl.ProductionListID DESC LIMIT 1) AS OpenProductionListID,
         (SELECT pl.ProductionListTypeID FROM ProductionList pl WHERE pl.JobID = j.JobID AND pl.ProductionListStatusID = 1
          ORDER BY pl.ProductionListID DESC LIMIT 1) AS OpenProductionListTypeID,
         CASE j.JobStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 7 WHEN 5 THEN 4 WHEN 6 THEN 9 END AS TrafficLightID
  FROM Job j
  JOIN JobStatus js ON js.JobStatusID = j.JobStatusID
  LEFT JOIN Quote q ON q.QuoteID = j.QuoteID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  LEFT JOIN EndClient e ON e.EndClientID = j.EndClientID
  LEFT JOIN BuildType bt ON bt.BuildTypeID = j.BuildTypeID
  LEFT JOIN Manufacturer m ON m.ManufacturerID = j.ManufacturerID
  LEFT JOIN VehicleModel vm ON vm.VehicleModelID = j.VehicleModelID
  LEFT JOIN DBUser u ON u.DBUserID = j.AddedByUID
  WHERE (JobID IS NULL OR j.JobID = JobID)
  ORDER BY j.JobNo DESC;
END$$

CREATE PROCEDURE usp_SaveJob(IN AdditionalNotes TEXT, IN BuildTypeID INT, IN CabTypeID INT, IN ChassisColour VARCHAR(100), IN ChassisNo VARCHAR(100), IN ClientContactID INT, IN ClientID INT, IN EndClientID INT, IN FileLocation VARCHAR(500), IN GVW DECIMAL(18,4), IN HeightDimensionTypeID INT, IN IsNextJobBatch TINYINT(1), IN IsReadyToPurchase TINYINT(1), IN IsVehicleOnSite TINYINT(1), IN JobByUID INT, INOUT JobID INT, IN JobPrice DECIMAL(19,4), IN LengthDimensionTypeID INT, IN ManufacturerID INT, IN NoOfAxles INT, IN Notes TEXT, IN PORef VARCHAR(100), IN ProductionYear INT, IN StartDate DATE, IN TargetCompletionDate DATE, IN VehicleHeight DECIMAL(18,4), IN VehicleLength DECIMAL(18,4), IN VehicleModelID INT, IN VehicleWidth DECIMAL(18,4), IN WidthDimensionTypeID INT)
BEGIN
  IF ClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Client is required';
  END IF;
  IF ClientContactID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM Contact c WHERE c.ContactID = ClientContactID AND c.ClientID = ClientID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Contact does not belong to the Client';
  END IF;
  IF TargetCompletionDate IS NOT NULL AND StartDate IS NOT NULL AND TargetCompletionDate < StartDate THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Target Completion Date cannot be before the Start Date';
  END IF;
  IF COALESCE(JobID, 0) = 0 THEN
    INSERT INTO Job (JobNo, JobStatusID, ClientID, ClientContactID, EndClientID, JobByUID, BuildTypeID, CabTypeID, ManufacturerID,
                     VehicleModelID, ProductionYear, NoOfAxles, GVW, VehicleHeight, VehicleLength, VehicleWidth,
                     HeightDimensionTypeID, LengthDimensionTypeID, WidthDimensionTypeID, ChassisColour, ChassisNo, PORef,
                     JobPrice, IsNextJobBatch, IsReadyToPurchase, IsVehicleOnSite, StartDate, TargetCompletionDate,
                     Notes, AdditionalNotes, FileLocation, AddedByUID)
    SELECT COALESCE(MAX(x.JobNo), 0) + 1, 1, ClientID, ClientContactID, EndClientID, JobByUID, BuildTypeID, CabTypeID, ManufacturerID,
           VehicleModelID, ProductionYear, NoOfAxles, GVW, VehicleHeight, VehicleLength, VehicleWidth,
           HeightDimensionTypeID, LengthDimensionTypeID, WidthDimensionTypeID, ChassisColour, ChassisNo, PORef,
           JobPrice, COALESCE(IsNextJobBatch, 0), COALESCE(IsReadyToPurchase, 0), COALESCE(IsVehicleOnSite, 0),
           StartDate, TargetCompletionDate, Notes, AdditionalNotes, FileLocation, fn_CurrentDBUserID()
    FROM Job x;
    SET JobID = LAST_INSERT_ID();
  ELSE
    IF EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.JobStatusID = 4) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A cancelled Job cannot be changed';
    END IF;
    UPDATE Job j SET j.ClientID = ClientID, j.ClientContactID = ClientContactID, j.EndClientID = EndClientID, j.JobByUID = JobByUID,
      j.BuildTypeID = BuildTypeID, j.CabTypeID = CabTypeID, j.ManufacturerID = ManufacturerID, j.VehicleModelID = VehicleModelID,
      j.ProductionYear = ProductionYear, j.NoOfAxles = NoOfAxles, j.GVW = GVW, j.VehicleHeight = VehicleHeight,
      j.VehicleLength = VehicleLength, j.VehicleWidth = VehicleWidth, j.HeightDimensionTypeID = HeightDimensionTypeID,
      j.LengthDimensionTypeID = LengthDimensionTypeID, j.WidthDimensionTypeID = WidthDimensionTypeID,
      j.ChassisColour = ChassisColour, j.ChassisNo = ChassisNo, j.PORef = PORef, j.JobPrice = JobPrice,
      j.IsNextJobBatch = COALESCE(IsNextJobBatch, 0), j.IsReadyToPurchase = COALESCE(IsReadyToPurchase, 0),
      j.IsVehicleOnSite = COALESCE(IsVehicleOnSite, 0), j.StartDate = StartDate, j.TargetCompletionDate = TargetCompletionDate,
      j.Notes = Notes, j.AdditionalNotes = AdditionalNotes, j.FileLocation = FileLocation
    WHERE j.JobID = JobID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJob(IN JobID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = JobID AND pl.ProductionListStatusID = 2) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has confirmed Production Lists and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM Timesheet t WHERE t.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has timesheets and cannot be deleted';
  END IF;
  -- Stock held for the job is free again.
  DELETE FROM StockAllocation WHERE StockAllocation.JobID = JobID;
  DELETE pli FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID WHERE pl.JobID = JobID;
  DELETE FROM ProductionList WHERE ProductionList.JobID = JobID;
  DELETE i FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID WHERE jp.JobID = JobID;
  DELETE FROM JobProduct WHERE JobProduct.JobID = JobID;
  DELETE FROM JobItem WHERE JobItem.JobID = JobID;
  DELETE FROM JobOption WHERE JobOption.JobID = JobID;
  DELETE FROM Job WHERE Job.JobID = JobID;
END$$

CREATE PROCEDURE usp_GetJob_List(IN CompletionDateFrom DATE, IN CompletionDateTo DATE, IN StartDateFrom DATE, IN StartDateTo DATE, IN BuildTypeID INT, IN CabTypeID INT, IN ChassisNo VARCHAR(100), IN ClientContactID INT, IN ClientID INT, IN EndClientID INT, IN IsActive TINYINT(1), IN JobByUID INT, IN JobNo INT, IN JobStatusID INT, IN PORef VARCHAR(100), IN ProductionYear INT, IN QuoteID INT, IN QuoteNo INT)
BEGIN
  SELECT j.JobID, j.JobNo, j.QuoteID, q.QuoteNo, CASE WHEN q.QuoteID IS NOT NULL THEN ufn_QuoteNoText(q.QuoteNo, q.VersionNo) END AS QuoteNoText,
         q.TotalExcVAT AS QuotePrice, j.JobStatusID, js.JobStatusName, j.ClientID, c.ClientName, j.ClientContactID,
         j.EndClientID, e.EndClientName, j.JobByUID, j.BuildTypeID, j.CabTypeID, j.ChassisNo, j.PORef, j.ProductionYear,
         m.ManufacturerName, vm.VehicleModelName, j.JobPrice, j.StartDate, j.IsVehicleOnSite, j.AddedDateTime,
         ufn_ToBit(j.JobStatusID NOT IN (3, 4)) AS IsActive,
         ufn_ToBit(EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = j.JobID AND pl.ProductionListStatusID = 1)) AS HasOpenProductionList,
         ufn_ToBit(EXISTS (SELECT 1 FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
                   WHERE jp.JobID = j.JobID AND ufn_StockQty(i.ProductID, i.ProductOptionID, NULL) > 0
                     AND ufn_JobUsedQty(j.JobID, i.ProductID, i.ProductOptionID) < i.ItemQty)) AS HasAvailableStock,
         ufn_ToBit(EXISTS (SELECT 1 FROM StockAllocation sa WHERE sa.JobID = j.JobID AND sa.PurchaseOrderLineID IS NOT NULL
                   GROUP BY sa.ProductID, sa.ProductOptionID HAVING SUM(sa.ItemQty) > 0)) AS HasPurchaseStock,
         CASE j.JobStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 7 WHEN 5 THEN 4 WHEN 6 THEN 9 END AS TrafficLightID
  FROM Job j
  JOIN JobStatus js ON js.JobStatusID = j.JobStatusID
  LEFT JOIN Quote q ON q.QuoteID = j.QuoteID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  LEFT JOIN EndClient e ON e.EndClientID = j.EndClientID
  LEFT JOIN Manufacturer m ON m.ManufacturerID = j.ManufacturerID
  LEFT JOIN VehicleModel vm ON vm.VehicleModelID = j.VehicleModelID
  WHERE (CompletionDateFrom IS NULL OR j.CompletionDate >= CompletionDateFrom)
    AND (CompletionDateTo IS NULL OR j.CompletionDate <= CompletionDateTo)
    AND (StartDateFrom IS NULL OR j.StartDate >= StartDateFrom)
    AND (StartDateTo IS NULL OR j.StartDate <= StartDateTo)
    AND (BuildTypeID IS NULL OR j.BuildTypeID = BuildTypeID)
    AND (CabTypeID IS NULL OR j.CabTypeID = CabTypeID)
    AND (COALESCE(ChassisNo, '') = '' OR j.ChassisNo LIKE CONCAT('%', ChassisNo, '%'))
    AND (ClientContactID IS NULL OR j.ClientContactID = ClientContactID)
    AND (ClientID IS NULL OR j.ClientID = ClientID)
    AND (EndClientID IS NULL OR j.EndClientID = EndClientID)
    AND (COALESCE(IsActive, 0) = 0 OR j.JobStatusID NOT IN (3, 4))
    AND (JobByUID IS NULL OR j.JobByUID = JobByUID)
    AND (JobNo IS NULL OR j.JobNo = JobNo)
    AND (JobStatusID IS NULL OR j.JobStatusID = JobStatusID OR (JobStatusID = -1 AND j.JobStatusID NOT IN (3, 4)))
    AND (COALESCE(PORef, '') = '' OR j.PORef LIKE CONCAT('%', PORef, '%'))
    AND (ProductionYear IS NULL OR j.ProductionYear = ProductionYear)
    AND (QuoteID IS NULL OR j.QuoteID = QuoteID)
    AND (QuoteNo IS NULL OR q.QuoteNo = QuoteNo)
  ORDER BY j.JobNo DESC;
END$$

CREATE PROCEDURE usp_GetJob_SimpleList(IN ClientID INT, IN IsActive TINYINT(1))
BEGIN
  SELECT j.JobID, ufn_JobFullName(j.JobID) AS JobFullName, j.ClientID, j.IsReadyToPurchase,
         ufn_ToBit(j.JobStatusID NOT IN (3, 4)) AS IsActive, ufn_ToBit(j.JobStatusID NOT IN (3, 4)) AS IsCurrent,
         ufn_ToBit(EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = j.JobID AND pl.ProductionListStatusID = 1)) AS HasOpenProductionList
  FROM Job j
  WHERE (ClientID IS NULL OR j.ClientID = ClientID)
    AND (COALESCE(IsActive, 0) = 0 OR j.JobStatusID NOT IN (3, 4))
  ORDER BY j.JobNo DESC;
END$$

CREATE PROCEDURE usp_GetJob_Editor(IN JobID INT)
BEGIN
  SELECT j.JobID, j.ClientID, j.ClientContactID, j.JobByUID, j.StartDate, ufn_JobFullName(j.JobID) AS JobFullName
  FROM Job j WHERE (JobID IS NULL OR j.JobID = JobID);
END$$

-- The jobs that stock on a purchase order is allocated to, and the reverse.
CREATE PROCEDURE usp_GetJob_ByPurchaseOrder(IN PurchaseOrderID INT)
BEGIN
  SELECT DISTINCT l.PurchaseOrderID, sa.JobID, ufn_JobFullName(sa.JobID) AS JobFullName
  FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
  WHERE sa.JobID IS NOT NULL AND (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
  ORDER BY JobFullName;
END$$

CREATE PROCEDURE usp_GetPurchaseOrder_ByJob(IN JobID INT)
BEGIN
  SELECT DISTINCT sa.JobID, po.PurchaseOrderID, po.PurchaseOrderNo, ufn_PurchaseOrderNoText(po.PurchaseOrderNo) AS PurchaseOrderNoText
  FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  WHERE sa.JobID = JobID
  ORDER BY po.PurchaseOrderNo DESC;
END$$

-- Option totals, and the status of an open job from its progress.
CREATE PROCEDURE usp_ProcessJob_CalcTotals(INOUT JobID INT)
BEGIN
  UPDATE Job j SET j.TotalOptionPriceExcVAT = (SELECT COALESCE(SUM(o.PriceExcVAT), 0) FROM JobOption o WHERE o.JobID = j.JobID),
    j.JobStatusID = CASE
      WHEN j.JobStatusID IN (3, 4) THEN j.JobStatusID
      WHEN j.IsNextJobBatch = 1 THEN 6
      WHEN EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = j.JobID AND pl.ProductionListStatusID = 2 AND pl.ProductionListTypeID = 1) THEN 5
      WHEN j.StartDate <= CURDATE() THEN 2
      ELSE 1 END
  WHERE j.JobID = JobID;
END$$

CREATE PROCEDURE usp_ProcessJob_Cancel(INOUT JobID INT)
BEGIN
  DECLARE v_StatusID INT;
  SELECT j.JobStatusID INTO v_StatusID FROM Job j WHERE j.JobID = JobID;
  IF v_StatusID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job was not found';
  END IF;
  IF v_StatusID = 3 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A completed Job cannot be cancelled';
  END IF;
  IF EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = JobID AND pl.ProductionListStatusID = 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has an unconfirmed Production List; confirm or delete it first';
  END IF;
  UPDATE Job j SET j.JobStatusID = 4 WHERE j.JobID = JobID;
END$$

CREATE PROCEDURE usp_ProcessJob_MarkAsComplete(INOUT JobID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.JobStatusID NOT IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only an open Job can be marked as complete';
  END IF;
  IF EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = JobID AND pl.ProductionListStatusID = 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has an unconfirmed Production List; confirm or delete it first';
  END IF;
  UPDATE Job j SET j.JobStatusID = 3, j.CompletionDate = CURDATE() WHERE j.JobID = JobID;
END$$

CREATE PROCEDURE usp_ProcessJob_UnMarkAsComplete(INOUT JobID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.JobStatusID = 3) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only a completed Job can be reopened';
  END IF;
  UPDATE Job j SET j.JobStatusID = 2, j.CompletionDate = NULL WHERE j.JobID = JobID;
  CALL usp_ProcessJob_CalcTotals(JobID);
END$$

-- Makes a job from a quote: its vehicle, items and confirmed options; the quote is accepted.
-- The silo sends JobID in only and reads QuoteID back.
CREATE PROCEDURE usp_ProcessJob_CreateFromQuote(IN JobByUID INT, IN JobID INT, INOUT QuoteID INT, IN StartDate DATE)
BEGIN
  DECLARE v_StatusID INT;
  SELECT q.QuoteStatusID INTO v_StatusID FROM Quote q WHERE q.QuoteID = QuoteID;
  IF v_StatusID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Quote was not found';
  END IF;
  IF v_StatusID IN (4, 5) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A rejected or cancelled Quote cannot become a Job';
  END IF;
  IF EXISTS (SELECT 1 FROM Job j WHERE j.QuoteID = QuoteID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Quote already has a Job';
  END IF;
  INSERT INTO Job (JobNo, QuoteID, JobStatusID, ClientID, ClientContactID, EndClientID, JobByUID, BuildTypeID, CabTypeID,
                   ManufacturerID, VehicleModelID, ProductionYear, NoOfAxles, GVW, VehicleHeight, VehicleLength, VehicleWidth,
                   HeightDimensionTypeID, LengthDimensionTypeID, WidthDimensionTypeID, JobPrice, StartDate, Notes,
                   AdditionalNotes, FileLocation, AddedByUID)
  SELECT (SELECT COALESCE(MAX(x.JobNo), 0) + 1 FROM Job x), q.QuoteID, 1, q.ClientID, q.ClientContactID, q.EndClientID,
         JobByUID, q.BuildTypeID, q.CabTypeID, q.ManufacturerID, q.VehicleModelID, q.ProductionYear, q.NoOfAxles, q.GVW,
         q.VehicleHeight, q.VehicleLength, q.VehicleWidth, q.HeightDimensionTypeID, q.LengthDimensionTypeID,
         q.WidthDimensionTypeID, q.TotalExcVAT, StartDate, q.Notes, q.AdditionalNotes, q.FileLocation, fn_CurrentDBUserID()
  FROM Quote q WHERE q.QuoteID = QuoteID;
  SET JobID = LAST_INSERT_ID();
  INSERT INTO JobItem (JobID, ItemTypeID, Notes)
  SELECT JobID, qi.ItemTypeID, qi.Notes FROM QuoteItem qi WHERE qi.QuoteID = QuoteID ORDER BY qi.QuoteItemID;
  INSERT INTO JobOption (JobID, OptionNo, Notes, PriceExcVAT)
  SELECT JobID, ROW_NUMBER() OVER (ORDER BY qo.OptionNo), qo.Notes, qo.PriceExcVAT
  FROM QuoteOption qo WHERE qo.QuoteID = QuoteID AND qo.IsConfirmed = 1;
  UPDATE Quote q SET q.QuoteStatusID = 3 WHERE q.QuoteID = QuoteID;
  CALL usp_ProcessJob_CalcTotals(JobID);
END$$

-- Copies a job (vehicle, items, options and bill of materials) for a client as a new job.
CREATE PROCEDURE usp_ProcessJob_Copy(IN ClientContactID INT, IN ClientID INT, IN JobByUID INT, IN JobID INT, INOUT NewJobID INT, IN StartDate DATE)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job to copy was not found';
  END IF;
  IF ClientContactID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM Contact c WHERE c.ContactID = ClientContactID
        AND c.ClientID = COALESCE(ClientID, (SELECT j.ClientID FROM Job j WHERE j.JobID = JobID))) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Contact does not belong to the Client';
  END IF;
  INSERT INTO Job (JobNo, JobStatusID, ClientID, ClientContactID, EndClientID, JobByUID, BuildTypeID, CabTypeID, ManufacturerID,
                   VehicleModelID, ProductionYear, NoOfAxles, GVW, VehicleHeight, VehicleLength, VehicleWidth,
                   HeightDimensionTypeID, LengthDimensionTypeID, WidthDimensionTypeID, ChassisColour, JobPrice, StartDate,
                   Notes, AdditionalNotes, FileLocation, AddedByUID)
  SELECT (SELECT COALESCE(MAX(x.JobNo), 0) + 1 FROM Job x), 1, COALESCE(ClientID, j.ClientID),
         CASE WHEN ClientID IS NULL OR ClientID = j.ClientID THEN COALESCE(ClientContactID, j.ClientContactID) ELSE ClientContactID END,
         j.EndClientID, COALESCE(JobByUID, j.JobByUID), j.BuildTypeID, j.CabTypeID, j.ManufacturerID, j.VehicleModelID,
         j.ProductionYear, j.NoOfAxles, j.GVW, j.VehicleHeight, j.VehicleLength, j.VehicleWidth, j.HeightDimensionTypeID,
         j.LengthDimensionTypeID, j.WidthDimensionTypeID, j.ChassisColour, j.JobPrice, StartDate, j.Notes,
         j.AdditionalNotes, j.FileLocation, fn_CurrentDBUserID()
  FROM Job j WHERE j.JobID = JobID;
  SET NewJobID = LAST_INSERT_ID();
  INSERT INTO JobItem (JobID, ItemTypeID, Notes)
  SELECT NewJobID, ji.ItemTypeID, ji.Notes FROM JobItem ji WHERE ji.JobID = JobID ORDER BY ji.JobItemID;
  INSERT INTO JobOption (JobID, OptionNo, Notes, PriceExcVAT)
  SELECT NewJobID, jo.OptionNo, jo.Notes, jo.PriceExcVAT FROM JobOption jo WHERE jo.JobID = JobID ORDER BY jo.OptionNo;
  -- Bill of materials: each line keeps its items, found again through the order of the lines.
  CREATE TEMPORARY TABLE tmp_JobProductCopy (OldID INT PRIMARY KEY, NewID INT);
  INSERT INTO JobProduct (JobID, ProductID, ProductOptionID, ItemQty)
  SELECT NewJobID, jp.ProductID, jp.ProductOptionID, jp.ItemQty FROM JobProduct jp WHERE jp.JobID = JobID ORDER BY jp.JobProductID;
  INSERT INTO tmp_JobProductCopy (OldID, NewID)
  SELECT o.JobProductID, n.JobProductID
  FROM (SELECT jp.JobProductID, ROW_NUMBER() OVER (ORDER BY jp.JobProductID) AS rn FROM JobProduct jp WHERE jp.JobID = JobID) o
  JOIN (SELECT jp.JobProductID, ROW_NUMBER() OVER (ORDER BY jp.JobProductID) AS rn FROM JobProduct jp WHERE jp.JobID = NewJobID) n
    ON n.rn = o.rn;
  INSERT INTO JobProductItem (JobProductID, ProductID, ProductOptionID, ItemQty)
  SELECT t.NewID, i.ProductID, i.ProductOptionID, i.ItemQty
  FROM JobProductItem i JOIN tmp_JobProductCopy t ON t.OldID = i.JobProductID ORDER BY i.JobProductItemID;
  DROP TEMPORARY TABLE tmp_JobProductCopy;
  CALL usp_ProcessJob_CalcTotals(NewJobID);
END$$

-- A product selection (kit) made from a job's bill of materials.
CREATE PROCEDURE usp_ProcessProductSelection_CreateFromJob(IN ClientID INT, IN EndClientID INT, IN JobID INT, INOUT NewProductID INT, IN NewProductName VARCHAR(200))
BEGIN
  IF TRIM(COALESCE(NewProductName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*New Product Name is required';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID WHERE jp.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has no Bill of Materials to copy';
  END IF;
  INSERT INTO Product (ProductNo, ProductName, ProductTypeID, ClientID, EndClientID, IsActive, IsConsumable)
  SELECT COALESCE(MAX(x.ProductNo), 0) + 1, NewProductName, 3, ClientID, EndClientID, 1, 0 FROM Product x;
  SET NewProductID = LAST_INSERT_ID();
  INSERT INTO ProductSelectionItem (ParentProductID, ProductID, ProductOptionID, ItemQty, LastUpdatedByUID, LastUpdatedDateTime)
  SELECT NewProductID, i.ProductID, i.ProductOptionID, SUM(i.ItemQty), fn_CurrentDBUserID(), NOW()
  FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
  WHERE jp.JobID = JobID
  GROUP BY i.ProductID, i.ProductOptionID;
END$$

-- ---------------------------------------------------------------- JobItem, JobOption
CREATE PROCEDURE usp_GetJobItem(IN JobID INT)
BEGIN
  SELECT ji.JobItemID, ji.JobID, ji.ItemTypeID, it.ItemTypeName, ji.Notes
  FROM JobItem ji LEFT JOIN ItemType it ON it.ItemTypeID = ji.ItemTypeID
  WHERE (JobID IS NULL OR ji.JobID = JobID)
  ORDER BY it.SortOrder, ji.JobItemID;
END$$

CREATE PROCEDURE usp_SaveJobItem(IN ItemTypeID INT, IN JobID INT, INOUT JobItemID INT, IN Notes TEXT)
BEGIN
  IF ItemTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Item Type is required';
  END IF;
  IF COALESCE(JobItemID, 0) = 0 THEN
    INSERT INTO JobItem (JobID, ItemTypeID, Notes) VALUES (JobID, ItemTypeID, Notes);
    SET JobItemID = LAST_INSERT_ID();
  ELSE
    UPDATE JobItem ji SET ji.ItemTypeID = ItemTypeID, ji.Notes = Notes WHERE ji.JobItemID = JobItemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJobItem(IN JobItemID INT)
BEGIN
  DELETE FROM JobItem WHERE JobItem.JobItemID = JobItemID;
END$$

CREATE PROCEDURE usp_GetJobItem_Report(IN JobID INT)
BEGIN
  SELECT ji.JobID, it.ItemTypeName, ji.Notes
  FROM JobItem ji LEFT JOIN ItemType it ON it.ItemTypeID = ji.ItemTypeID
  WHERE ji.JobID = JobID
  ORDER BY it.SortOrder, ji.JobItemID;
END$$

CREATE PROCEDURE usp_GetJobOption(IN JobID INT)
BEGIN
  SELECT jo.JobOptionID, jo.JobID, jo.OptionNo, jo.Notes, jo.PriceExcVAT
  FROM JobOption jo WHERE (JobID IS NULL OR jo.JobID = JobID) ORDER BY jo.OptionNo;
END$$

CREATE PROCEDURE usp_SaveJobOption(IN JobID INT, INOUT JobOptionID INT, IN Notes TEXT, IN PriceExcVAT DECIMAL(19,4))
BEGIN
  IF COALESCE(JobOptionID, 0) = 0 THEN
    INSERT INTO JobOption (JobID, OptionNo, Notes, PriceExcVAT)
    SELECT JobID, COALESCE(MAX(x.OptionNo), 0) + 1, Notes, PriceExcVAT FROM JobOption x WHERE x.JobID = JobID;
    SET JobOptionID = LAST_INSERT_ID();
  ELSE
    UPDATE JobOption jo SET jo.Notes = Notes, jo.PriceExcVAT = PriceExcVAT WHERE jo.JobOptionID = JobOptionID;
  END IF;
  CALL usp_SetJobOptionTotal(JobID);
END$$

CREATE PROCEDURE usp_DeleteJobOption(IN JobOptionID INT)
BEGIN
  DECLARE v_JobID INT;
  SELECT jo.JobID INTO v_JobID FROM JobOption jo WHERE jo.JobOptionID = JobOptionID;
  DELETE FROM JobOption WHERE JobOption.JobOptionID = JobOptionID;
  CALL usp_SetJobOptionTotal(v_JobID);
END$$

-- The options tab saves without the job, so each option change keeps the job's option total in step.
CREATE PROCEDURE usp_SetJobOptionTotal(IN JobID INT)
BEGIN
  UPDATE Job j SET j.TotalOptionPriceExcVAT = (SELECT COALESCE(SUM(o.PriceExcVAT), 0) FROM JobOption o WHERE o.JobID = j.JobID)
  WHERE j.JobID = JobID;
END$$

DELIMITER ;

DELIMITER $$

-- ---------------------------------------------------------------- Bill of materials
-- A bill-of-materials line stands for single products: a product selection's items times the
-- quantity, or the product itself.
CREATE PROCEDURE usp_SaveJobProduct(IN ItemQty DECIMAL(18,4), IN JobID INT, INOUT JobProductID INT, IN ProductID INT, IN ProductOptionID INT)
BEGIN
  DECLARE v_TypeID INT; DECLARE v_HasOption TINYINT;
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.JobStatusID NOT IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Bill of Materials of a completed or cancelled Job cannot be changed';
  END IF;
  SELECT p.ProductTypeID, pt.HasProductOption AND EXISTS (SELECT 1 FROM ProductOption o WHERE o.ProductID = p.ProductID AND o.IsActive = 1)
  INTO v_TypeID, v_HasOption
  FROM Product p JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID WHERE p.ProductID = ProductID;
  IF v_TypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product is required';
  END IF;
  IF v_HasOption = 1 AND ProductOptionID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Option is required for this Product';
  END IF;
  IF COALESCE(ItemQty, 0) <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Quantity must be greater than zero';
  END IF;
  IF COALESCE(JobProductID, 0) = 0 THEN
    INSERT INTO JobProduct (JobID, ProductID, ProductOptionID, ItemQty) VALUES (JobID, ProductID, ProductOptionID, ItemQty);
    SET JobProductID = LAST_INSERT_ID();
  ELSE
    UPDATE JobProduct jp SET jp.ProductID = ProductID, jp.ProductOptionID = ProductOptionID, jp.ItemQty = ItemQty
    WHERE jp.JobProductID = JobProductID;
    DELETE FROM JobProductItem WHERE JobProductItem.JobProductID = JobProductID;
  END IF;
  IF v_TypeID = 3 THEN
    INSERT INTO JobProductItem (JobProductID, ProductID, ProductOptionID, ItemQty)
    SELECT JobProductID, psi.ProductID, psi.ProductOptionID, psi.ItemQty * ItemQty
    FROM ProductSelectionItem psi WHERE psi.ParentProductID = ProductID ORDER BY psi.ProductSelectionItemID;
  ELSE
    INSERT INTO JobProductItem (JobProductID, ProductID, ProductOptionID, ItemQty) VALUES (JobProductID, ProductID, ProductOptionID, ItemQty);
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJobProduct(IN JobProductID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM JobProduct jp JOIN Job j ON j.JobID = jp.JobID WHERE jp.JobProductID = JobProductID AND j.JobStatusID IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Bill of Materials of a completed or cancelled Job cannot be changed';
  END IF;
  DELETE FROM JobProductItem WHERE JobProductItem.JobProductID = JobProductID;
  DELETE FROM JobProduct WHERE JobProduct.JobProductID = JobProductID;
END$$

CREATE PROCEDURE usp_GetJobProduct(IN DBSearchText VARCHAR(200), IN ClientID INT, IN FilterProductTypeID INT, IN IsNotConsumable TINYINT(1), IN JobID INT, IN JobProductID INT)
BEGIN
  SELECT jp.JobProductID, jp.JobID, j.ClientID, jp.ProductID, p.ProductName, ufn_ProductCode(p.ProductID) AS ProductCode,
         jp.ProductOptionID, p.ProductTypeID, pt.ProductTypeName, pt.HasProductOption, jp.ItemQty,
         ufn_ToBit(p.ProductTypeID = 3) AS IsProductSelection, ufn_ToBit(p.ProductTypeID <> 3) AS IsNotProductSelection,
         ufn_ToBit(p.IsConsumable = 0) AS IsNotConsumable, ufn_ToBit(j.JobStatusID NOT IN (3, 4)) AS IsActive,
         FilterProductTypeID AS FilterProductTypeID,
         CASE WHEN p.IsActive = 0 THEN 7 WHEN p.ProductTypeID = 3 THEN 4 ELSE 6 END AS TrafficLightID
  FROM JobProduct jp
  JOIN Job j ON j.JobID = jp.JobID
  JOIN Product p ON p.ProductID = jp.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE (JobProductID IS NULL OR jp.JobProductID = JobProductID)
    AND (JobID IS NULL OR jp.JobID = JobID)
    AND (ClientID IS NULL OR j.ClientID = ClientID)
    AND (FilterProductTypeID IS NULL OR p.ProductTypeID = FilterProductTypeID)
    AND (COALESCE(IsNotConsumable, 0) = 0 OR p.IsConsumable = 0)
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY pt.ProductTypeName, p.ProductName;
END$$

CREATE PROCEDURE usp_GetJobProductItem(IN IsNotConsumable TINYINT(1), IN JobID INT, IN JobProductItemID INT, IN ProductTypeID INT)
BEGIN
  SELECT i.JobProductItemID, i.JobProductID, jp.JobID, i.ProductID, p.ProductName, ufn_ProductCode(p.ProductID) AS ProductCode,
         CONCAT_WS(' - ', p.ProductName, po.ProductOptionName) AS ProductFullName, i.ProductOptionID, po.ProductOptionName,
         p.ProductTypeID, pt.ProductTypeName, i.ItemQty, ufn_ToBit(p.IsConsumable = 0) AS IsNotConsumable,
         ufn_ToBit(j.JobStatusID IN (3, 4)) AS IsNotCurrent,
         ufn_ToBit(EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.JobID = jp.JobID AND pl.ProductionListStatusID = 1)) AS HasOpenProductionList
  FROM JobProductItem i
  JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
  JOIN Job j ON j.JobID = jp.JobID
  JOIN Product p ON p.ProductID = i.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = i.ProductOptionID
  WHERE (JobProductItemID IS NULL OR i.JobProductItemID = JobProductItemID)
    AND (JobID IS NULL OR jp.JobID = JobID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (COALESCE(IsNotConsumable, 0) = 0 OR p.IsConsumable = 0)
  ORDER BY pt.ProductTypeName, p.ProductName;
END$$

CREATE PROCEDURE usp_SaveJobProductItem(IN ItemQty DECIMAL(18,4), IN JobProductID INT, INOUT JobProductItemID INT, IN ProductID INT, IN ProductOptionID INT)
BEGIN
  IF COALESCE(JobProductItemID, 0) <> 0 AND JobProductID IS NULL THEN
    SELECT i.JobProductID INTO JobProductID FROM JobProductItem i WHERE i.JobProductItemID = JobProductItemID;
  END IF;
  IF NOT EXISTS (SELECT 1 FROM JobProduct jp JOIN Job j ON j.JobID = jp.JobID WHERE jp.JobProductID = JobProductID AND j.JobStatusID NOT IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Bill of Materials of a completed or cancelled Job cannot be changed';
  END IF;
  IF ProductID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product is required';
  END IF;
  IF COALESCE(ItemQty, 0) < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Quantity cannot be negative';
  END IF;
  IF ProductOptionID IS NULL AND EXISTS (SELECT 1 FROM Product p JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
                                         WHERE p.ProductID = ProductID AND pt.HasProductOption = 1
                                           AND EXISTS (SELECT 1 FROM ProductOption o WHERE o.ProductID = p.ProductID AND o.IsActive = 1)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Option is required for this Product';
  END IF;
  IF COALESCE(JobProductItemID, 0) = 0 THEN
    INSERT INTO JobProductItem (JobProductID, ProductID, ProductOptionID, ItemQty) VALUES (JobProductID, ProductID, ProductOptionID, COALESCE(ItemQty, 0));
    SET JobProductItemID = LAST_INSERT_ID();
  ELSE
    UPDATE JobProductItem i SET i.ProductID = ProductID, i.ProductOptionID = ProductOptionID, i.ItemQty = COALESCE(ItemQty, 0)
    WHERE i.JobProductItemID = JobProductItemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJobProductItem(IN JobProductItemID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID JOIN Job j ON j.JobID = jp.JobID
             WHERE i.JobProductItemID = JobProductItemID AND j.JobStatusID IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Bill of Materials of a completed or cancelled Job cannot be changed';
  END IF;
  DELETE FROM JobProductItem WHERE JobProductItem.JobProductItemID = JobProductItemID;
END$$

-- The stock position of each product (option) on the jobs' bills of materials: BOM quantity,
-- taken into production (used), on unconfirmed pick lists (pending), still required, in stock,
-- on order for the job, and the costs at the preferred supplier's price.
CREATE PROCEDURE usp_GetJobProduct_Total(IN DBSearchText VARCHAR(200), IN ClientID INT, IN IsCurrent TINYINT(1), IN IsInStock TINYINT(1), IN IsNotConsumable TINYINT(1), IN IsOnOrder TINYINT(1), IN IsPurchaseReq TINYINT(1), IN JobID INT, IN ProductTypeID INT)
BEGIN
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  SELECT ufn_BOMRowNo(t.JobID, t.ProductID, t.ProductOptionID) AS RowNo, t.*,
         ufn_ToBit(t.IsConsumable = 0) AS IsNotConsumable, ufn_ToBit(t.JobStatusID NOT IN (3, 4)) AS IsCurrent,
         t.BOMQty * t.ItemPrice AS TotalCost, t.RequiredQty * t.ItemPrice AS RequiredCost, t.UsedQty * t.ItemPrice AS AllocatedCost,
         ufn_ToBit(t.RequiredQty > 0 AND t.AvailableQty > 0) AS IsInStock,
         ufn_ToBit(t.PurchaseQty > 0) AS IsOnOrder,
         ufn_ToBit(t.RequiredQty > t.AvailableQty + t.PurchaseQty) AS IsPurchaseReq,
         CASE WHEN t.RequiredQty = 0 THEN 1 WHEN t.AvailableQty >= t.RequiredQty THEN 2
              WHEN t.AvailableQty + t.PurchaseQty >= t.RequiredQty THEN 5 ELSE 3 END AS TrafficLightID
  FROM (
    SELECT b.JobID, j.ClientID, b.ProductID, b.ProductOptionID, p.ProductName, ufn_ProductCode(p.ProductID) AS ProductCode,
           po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName, p.IsConsumable, j.JobStatusID, b.BOMQty,
           ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID) AS UsedQty,
           ufn_JobPendingQty(b.JobID, b.ProductID, b.ProductOptionID) AS PendingQty,
           GREATEST(b.BOMQty - ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID)
                    - ufn_JobPendingQty(b.JobID, b.ProductID, b.ProductOptionID), 0) AS RequiredQty,
           ufn_StockQty(b.ProductID, b.ProductOptionID, NULL) AS AvailableQty,
           ufn_OnOrderQty(b.ProductID, b.ProductOptionID) AS PurchaseQty,
           ufn_ItemPrice(b.ProductID) AS ItemPrice, '' AS QtyTakenBlankText, '' AS TakenByBlankText
    FROM (SELECT jp.JobID, i.ProductID, i.ProductOptionID, SUM(i.ItemQty) AS BOMQty
          FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
          WHERE (JobID IS NULL OR jp.JobID = JobID)
          GROUP BY jp.JobID, i.ProductID, i.ProductOptionID) b
    JOIN Job j ON j.JobID = b.JobID
    JOIN Product p ON p.ProductID = b.ProductID
    JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
    LEFT JOIN ProductOption po ON po.ProductOptionID = b.ProductOptionID
    WHERE (ClientID IS NULL OR j.ClientID = ClientID)
      AND (COALESCE(IsCurrent, 0) = 0 OR j.JobStatusID NOT IN (3, 4))
      AND (COALESCE(IsNotConsumable, 0) = 0 OR p.IsConsumable = 0)
      AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
      AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%'))
  ) t
  WHERE (COALESCE(IsInStock, 0) = 0 OR (t.RequiredQty > 0 AND t.AvailableQty > 0))
    AND (COALESCE(IsOnOrder, 0) = 0 OR t.PurchaseQty > 0)
    AND (COALESCE(IsPurchaseReq, 0) = 0 OR t.RequiredQty > t.AvailableQty + t.PurchaseQty)
  ORDER BY t.JobID, t.ProductTypeName, t.ProductName;
END$$

-- What each open job still needs of a product (option), under the stock requirement rows
-- (usp_GetMovement_CurrentStockReq) in the grid: ROWNO is the number of that product's row there,
-- counted over the same products in the same order (name, option name).
CREATE PROCEDURE usp_GetJobProduct_StockRequiredList(IN ClientID INT, IN IsConsumable TINYINT(1), IN JobID INT, IN ProductID INT, IN ProductTypeID INT, IN SupplierID INT)
BEGIN
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  SELECT r.RowNo, r.SupplierID, t.*,
         CASE WHEN t.AvailableQty >= t.RequiredQty THEN 2 WHEN t.AvailableQty + t.PurchaseQty >= t.RequiredQty THEN 5 ELSE 3 END AS TrafficLightID
  FROM (
    SELECT b.JobID, j.JobNo, j.StartDate, j.ClientID, c.ClientName, b.ProductID, b.ProductOptionID, p.ProductTypeID, p.IsConsumable,
           b.BOMQty, ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID) AS UsedQty,
           ufn_JobPendingQty(b.JobID, b.ProductID, b.ProductOptionID) AS PendingQty,
           GREATEST(b.BOMQty - ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID)
                    - ufn_JobPendingQty(b.JobID, b.ProductID, b.ProductOptionID), 0) AS RequiredQty,
           ufn_StockQty(b.ProductID, b.ProductOptionID, NULL) AS AvailableQty,
           ufn_OnOrderQty(b.ProductID, b.ProductOptionID) AS PurchaseQty
    FROM (SELECT jp.JobID, i.ProductID, i.ProductOptionID, SUM(i.ItemQty) AS BOMQty
          FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
          GROUP BY jp.JobID, i.ProductID, i.ProductOptionID) b
    JOIN Job j ON j.JobID = b.JobID
    LEFT JOIN Client c ON c.ClientID = j.ClientID
    JOIN Product p ON p.ProductID = b.ProductID
    WHERE j.JobStatusID NOT IN (3, 4) AND b.BOMQty > ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID)
      AND (ClientID IS NULL OR j.ClientID = ClientID)
      AND (JobID IS NULL OR b.JobID = JobID)
  ) t
  JOIN (SELECT ufn_ToInt(ROW_NUMBER() OVER (ORDER BY p.ProductName, po.ProductOptionName)) AS RowNo, k.ProductID, k.ProductOptionID,
               (SELECT sp.SupplierID FROM SupplierProduct sp WHERE sp.ProductID = k.ProductID
                ORDER BY sp.IsCurrent DESC, sp.IsActive DESC, sp.SupplierProductID DESC LIMIT 1) AS SupplierID
        FROM (SELECT DISTINCT i.ProductID, i.ProductOptionID
              FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID JOIN Job j ON j.JobID = jp.JobID
              WHERE j.JobStatusID NOT IN (3, 4) AND (ClientID IS NULL OR j.ClientID = ClientID) AND (JobID IS NULL OR j.JobID = JobID)
              UNION ALL
              SELECT p2.ProductID, NULL FROM Product p2
              WHERE p2.IsActive = 1 AND COALESCE(p2.TargetQty, 0) > 0 AND ClientID IS NULL AND JobID IS NULL
                AND NOT EXISTS (SELECT 1 FROM JobProductItem i2 JOIN JobProduct jp2 ON jp2.JobProductID = i2.JobProductID JOIN Job j2 ON j2.JobID = jp2.JobID
                                WHERE i2.ProductID = p2.ProductID AND i2.ProductOptionID IS NULL AND j2.JobStatusID NOT IN (3, 4))) k
        JOIN Product p ON p.ProductID = k.ProductID
        LEFT JOIN ProductOption po ON po.ProductOptionID = k.ProductOptionID
        WHERE (ProductID IS NULL OR k.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
          AND (COALESCE(IsConsumable, 0) = 0 OR p.IsConsumable = 1)
          AND (SupplierID IS NULL OR (SELECT sp.SupplierID FROM SupplierProduct sp WHERE sp.ProductID = k.ProductID
                                      ORDER BY sp.IsCurrent DESC, sp.IsActive DESC, sp.SupplierProductID DESC LIMIT 1) = SupplierID)) r
    ON r.ProductID = t.ProductID AND r.ProductOptionID <=> t.ProductOptionID
  ORDER BY r.RowNo, t.StartDate, t.JobNo;
END$$

-- The open jobs that still require a product (option).
CREATE PROCEDURE usp_GetJobProduct_Required(IN ProductID INT, IN ProductOptionID INT)
BEGIN
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  SELECT b.JobID, b.ProductID, b.ProductOptionID,
         CONCAT(ufn_JobFullName(b.JobID), ' (', TRIM(TRAILING '.' FROM TRIM(TRAILING '0' FROM
                CAST(b.BOMQty - ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID) AS CHAR))), ' required)') AS JobText
  FROM (SELECT jp.JobID, i.ProductID, i.ProductOptionID, SUM(i.ItemQty) AS BOMQty
        FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
        WHERE i.ProductID = ProductID AND i.ProductOptionID <=> ProductOptionID
        GROUP BY jp.JobID, i.ProductID, i.ProductOptionID) b
  JOIN Job j ON j.JobID = b.JobID
  WHERE j.JobStatusID NOT IN (3, 4) AND b.BOMQty > ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID)
  ORDER BY j.StartDate, j.JobNo;
END$$

DELIMITER ;

DELIMITER $$

-- ---------------------------------------------------------------- Production (pick) lists
CREATE PROCEDURE usp_GetProductionListType()
BEGIN
  SELECT t.ProductionListTypeID, t.ProductionListTypeName FROM ProductionListType t ORDER BY t.ProductionListTypeID;
END$$

CREATE PROCEDURE usp_GetProductionList(IN ProductionListID INT)
BEGIN
  SELECT pl.ProductionListID, pl.ProductionListNo, pl.JobID, j.ClientID, pl.ProductionListTypeID, t.ProductionListTypeName,
         pl.ProductionListStatusID, s.ProductionListStatusName, pl.ProductionDate, pl.ConfirmedDateTime,
         CONCAT('PL', LPAD(pl.ProductionListNo, 5, '0'), ' - ', t.ProductionListTypeName, ' - ', ufn_JobFullName(pl.JobID)) AS ProductionListFullName,
         ufn_ToBit(pl.ProductionListStatusID = 1) AS IsUnconfirmed
  FROM ProductionList pl
  JOIN Job j ON j.JobID = pl.JobID
  JOIN ProductionListType t ON t.ProductionListTypeID = pl.ProductionListTypeID
  JOIN ProductionListStatus s ON s.ProductionListStatusID = pl.ProductionListStatusID
  WHERE (ProductionListID IS NULL OR pl.ProductionListID = ProductionListID);
END$$

CREATE PROCEDURE usp_GetProductionList_List(IN DateFrom DATE, IN DateTo DATE, IN ClientID INT, IN IsUnconfirmed TINYINT(1), IN JobID INT, IN ProductionListTypeID INT)
BEGIN
  SELECT pl.ProductionListID, pl.ProductionListNo, pl.JobID, ufn_JobFullName(pl.JobID) AS JobFullName, j.ClientID, c.ClientName,
         pl.ProductionListTypeID, t.ProductionListTypeName, pl.ProductionDate,
         ufn_ToBit(pl.ProductionListTypeID = 1) AS IsPickToProduction, ufn_ToBit(pl.ProductionListTypeID = 2) AS IsReturnToStock,
         ufn_ToBit(pl.ProductionListStatusID = 1) AS IsUnconfirmed,
         (SELECT COALESCE(SUM(pli.ActualItemQty), 0) FROM ProductionListItem pli WHERE pli.ProductionListID = pl.ProductionListID) AS ProductionListActualItemCount,
         pl.ConfirmedDateTime, cu.DisplayName AS ConfirmedByUserDisplayName,
         CONCAT_WS(' ', uu.DisplayName, DATE_FORMAT(pl.UpdatedDateTime, '%d/%m/%Y %H:%i')) AS LastUpdatedText,
         CASE WHEN pl.ProductionListStatusID = 2 THEN 1 ELSE 2 END AS TrafficLightID
  FROM ProductionList pl
  JOIN Job j ON j.JobID = pl.JobID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  JOIN ProductionListType t ON t.ProductionListTypeID = pl.ProductionListTypeID
  LEFT JOIN DBUser cu ON cu.DBUserID = pl.ConfirmedByUID
  LEFT JOIN DBUser uu ON uu.DBUserID = pl.UpdatedByUID
  WHERE (DateFrom IS NULL OR DATE(pl.ProductionDate) >= DateFrom)
    AND (DateTo IS NULL OR DATE(pl.ProductionDate) <= DateTo)
    AND (ClientID IS NULL OR j.ClientID = ClientID)
    AND (COALESCE(IsUnconfirmed, 0) = 0 OR pl.ProductionListStatusID = 1)
    AND (JobID IS NULL OR pl.JobID = JobID)
    AND (ProductionListTypeID IS NULL OR pl.ProductionListTypeID = ProductionListTypeID)
  ORDER BY pl.ProductionListNo DESC;
END$$

-- Stock at a location not yet promised to other unconfirmed pick lists.
CREATE FUNCTION ufn_FreeStockQty(p_ProductID INT, p_ProductOptionID INT, p_StockLocationID INT, p_ExceptItemID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN ufn_StockQty(p_ProductID, p_ProductOptionID, p_StockLocationID)
     - (SELECT COALESCE(SUM(COALESCE(pli.ActualItemQty, 0)), 0)
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.ProductionListStatusID = 1 AND pl.ProductionListTypeID = 1 AND pli.ProductID = p_ProductID
          AND pli.ProductOptionID <=> p_ProductOptionID AND pli.StockLocationID = p_StockLocationID
          AND NOT (pli.ProductionListItemID <=> p_ExceptItemID))$$

CREATE PROCEDURE usp_GetProductionListItem(IN DBSearchText VARCHAR(200), IN JobID INT, IN ProductionListID INT, IN ProductTypeID INT)
BEGIN
  SELECT ufn_BOMRowNo(pl.JobID, pli.ProductID, pli.ProductOptionID) AS RowNo, pli.ProductionListItemID, pli.ProductionListID, pl.ProductionListNo, pl.JobID, pl.ProductionDate,
         s.ProductionListStatusName, t.ProductionListTypeName,
         ufn_ToBit(pl.ProductionListTypeID = 1) AS IsPickToProduction, ufn_ToBit(pl.ProductionListTypeID <> 1) AS IsNotPickToProduction,
         pli.ProductID, p.ProductName, pli.ProductOptionID, po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName,
         pli.StockLocationID, sl.StockLocationName, pli.ItemQty, pli.ActualItemQty,
         ufn_StockQty(pli.ProductID, pli.ProductOptionID, pli.StockLocationID) AS CurrentStockQty,
         CASE WHEN pl.ProductionListStatusID = 2 THEN ufn_StockQty(pli.ProductID, pli.ProductOptionID, pli.StockLocationID)
              ELSE ufn_FreeStockQty(pli.ProductID, pli.ProductOptionID, pli.StockLocationID, pli.ProductionListItemID) END AS AvailableQty,
         CASE WHEN pl.ProductionListStatusID = 2 THEN 1
              WHEN pl.ProductionListTypeID = 1 AND COALESCE(pli.ActualItemQty, 0)
                   > ufn_FreeStockQty(pli.ProductID, pli.ProductOptionID, pli.StockLocationID, pli.ProductionListItemID) THEN 3
              ELSE 2 END AS TrafficLightID
  FROM ProductionListItem pli
  JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
  JOIN ProductionListType t ON t.ProductionListTypeID = pl.ProductionListTypeID
  JOIN ProductionListStatus s ON s.ProductionListStatusID = pl.ProductionListStatusID
  JOIN Product p ON p.ProductID = pli.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = pli.ProductOptionID
  LEFT JOIN StockLocation sl ON sl.StockLocationID = pli.StockLocationID
  WHERE (JobID IS NULL OR pl.JobID = JobID)
    AND (ProductionListID IS NULL OR pli.ProductionListID = ProductionListID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY pl.ProductionListNo, pt.ProductTypeName, p.ProductName;
END$$

CREATE PROCEDURE usp_SaveProductionListItem(IN ActualItemQty DECIMAL(18,4), IN ProductID INT, IN ProductionListID INT, INOUT ProductionListItemID INT, IN ProductOptionID INT, IN StockLocationID INT)
BEGIN
  DECLARE v_TypeID INT;
  IF COALESCE(ProductionListItemID, 0) <> 0 AND ProductionListID IS NULL THEN
    SELECT pli.ProductionListID INTO ProductionListID FROM ProductionListItem pli WHERE pli.ProductionListItemID = ProductionListItemID;
  END IF;
  SELECT pl.ProductionListTypeID INTO v_TypeID FROM ProductionList pl
  WHERE pl.ProductionListID = ProductionListID AND pl.ProductionListStatusID = 1;
  IF v_TypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A confirmed Production List cannot be changed';
  END IF;
  IF ProductID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product is required';
  END IF;
  IF COALESCE(ActualItemQty, 0) < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Quantity cannot be negative';
  END IF;
  IF COALESCE(ActualItemQty, 0) > 0 AND StockLocationID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Stock Location is required';
  END IF;
  IF v_TypeID = 1 AND COALESCE(ActualItemQty, 0) > ufn_FreeStockQty(ProductID, ProductOptionID, StockLocationID, ProductionListItemID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*There is not enough stock at this Stock Location';
  END IF;
  IF COALESCE(ProductionListItemID, 0) = 0 THEN
    INSERT INTO ProductionListItem (ProductionListID, ProductID, ProductOptionID, StockLocationID, ItemQty, ActualItemQty)
    VALUES (ProductionListID, ProductID, ProductOptionID, StockLocationID, COALESCE(ActualItemQty, 0), ActualItemQty);
    SET ProductionListItemID = LAST_INSERT_ID();
  ELSE
    UPDATE ProductionListItem pli SET pli.ProductID = ProductID, pli.ProductOptionID = ProductOptionID,
      pli.StockLocationID = StockLocationID, pli.ActualItemQty = ActualItemQty
    WHERE pli.ProductionListItemID = ProductionListItemID;
  END IF;
  UPDATE ProductionList pl SET pl.UpdatedByUID = fn_CurrentDBUserID(), pl.UpdatedDateTime = NOW() WHERE pl.ProductionListID = ProductionListID;
END$$

CREATE PROCEDURE usp_DeleteProductionListItem(IN ProductionListItemID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
             WHERE pli.ProductionListItemID = ProductionListItemID AND pl.ProductionListStatusID = 2) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A confirmed Production List cannot be changed';
  END IF;
  DELETE FROM ProductionListItem WHERE ProductionListItem.ProductionListItemID = ProductionListItemID;
END$$

CREATE PROCEDURE usp_DeleteProductionList(IN ProductionListID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM ProductionList pl WHERE pl.ProductionListID = ProductionListID AND pl.ProductionListStatusID = 2) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A confirmed Production List cannot be deleted';
  END IF;
  DELETE FROM ProductionListItem WHERE ProductionListItem.ProductionListID = ProductionListID;
  DELETE FROM ProductionList WHERE ProductionList.ProductionListID = ProductionListID;
END$$

CREATE PROCEDURE usp_GetProductionListItem_ReturnToStock(IN DBSearchText VARCHAR(200), IN ProductionListID INT, IN ProductTypeID INT)
BEGIN
  SELECT pli.ProductionListItemID, pli.ProductionListID, p.ProductName, po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName,
         pli.StockLocationID, sl.StockLocationName, pli.ActualItemQty, pli.ItemQty AS AvailableQty,
         CASE WHEN pl.ProductionListStatusID = 2 THEN 1 WHEN COALESCE(pli.ActualItemQty, 0) > pli.ItemQty THEN 3 ELSE 2 END AS TrafficLightID
  FROM ProductionListItem pli
  JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
  JOIN Product p ON p.ProductID = pli.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = pli.ProductOptionID
  LEFT JOIN StockLocation sl ON sl.StockLocationID = pli.StockLocationID
  WHERE pl.ProductionListTypeID = 2
    AND (ProductionListID IS NULL OR pli.ProductionListID = ProductionListID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY pt.ProductTypeName, p.ProductName;
END$$

-- On a return-to-stock list ItemQty is what the job has taken, the most that can go back.
CREATE PROCEDURE usp_SaveProductionListItem_ReturnToStock(IN ActualItemQty DECIMAL(18,4), INOUT ProductionListItemID INT, IN StockLocationID INT)
BEGIN
  DECLARE v_ItemQty DECIMAL(18,4); DECLARE v_ListID INT;
  SELECT pli.ItemQty, pli.ProductionListID INTO v_ItemQty, v_ListID
  FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
  WHERE pli.ProductionListItemID = ProductionListItemID AND pl.ProductionListStatusID = 1;
  IF v_ListID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A confirmed Production List cannot be changed';
  END IF;
  IF COALESCE(ActualItemQty, 0) < 0 OR COALESCE(ActualItemQty, 0) > v_ItemQty THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity returned cannot be more than the quantity taken';
  END IF;
  IF COALESCE(ActualItemQty, 0) > 0 AND StockLocationID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Stock Location is required';
  END IF;
  UPDATE ProductionListItem pli SET pli.ActualItemQty = ActualItemQty, pli.StockLocationID = StockLocationID
  WHERE pli.ProductionListItemID = ProductionListItemID;
  UPDATE ProductionList pl SET pl.UpdatedByUID = fn_CurrentDBUserID(), pl.UpdatedDateTime = NOW() WHERE pl.ProductionListID = v_ListID;
END$$

-- Makes (or remakes, if the job has one open) a pick list of what the job still needs and stock
-- can give, taken from the product's default stock location first, then the fullest.
CREATE PROCEDURE usp_ProcessProductionList_Generate(IN JobID INT, INOUT ProductionListID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.JobStatusID NOT IN (3, 4)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Production Lists can only be made for an open Job';
  END IF;
  SET ProductionListID = (SELECT pl.ProductionListID FROM ProductionList pl WHERE pl.JobID = JobID
                          AND pl.ProductionListStatusID = 1 AND pl.ProductionListTypeID = 1 ORDER BY pl.ProductionListID LIMIT 1);
  -- What the job still needs, the free stock of those products by location, then what to take
  -- from where (worked in steps through temporary tables).
  DROP TEMPORARY TABLE IF EXISTS tmp_PickNeed, tmp_PickFree, tmp_Pick;
  CREATE TEMPORARY TABLE tmp_PickNeed AS
  SELECT b.ProductID, b.ProductOptionID, b.BOMQty - ufn_JobUsedQty(JobID, b.ProductID, b.ProductOptionID) AS RequiredQty
  FROM (SELECT i.ProductID, i.ProductOptionID, SUM(i.ItemQty) AS BOMQty
        FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
        WHERE jp.JobID = JobID GROUP BY i.ProductID, i.ProductOptionID) b;
  DELETE FROM tmp_PickNeed WHERE RequiredQty <= 0;
  CREATE TEMPORARY TABLE tmp_PickFree AS
  SELECT m.ProductID, m.ProductOptionID, m.StockLocationID, SUM(m.ItemQty) AS FreeQty
  FROM Movement m
  WHERE m.IsCurrent = 1 AND EXISTS (SELECT 1 FROM tmp_PickNeed n WHERE n.ProductID = m.ProductID AND n.ProductOptionID <=> m.ProductOptionID)
  GROUP BY m.ProductID, m.ProductOptionID, m.StockLocationID;
  UPDATE tmp_PickFree f SET f.FreeQty = f.FreeQty
    - (SELECT COALESCE(SUM(COALESCE(pli.ActualItemQty, 0)), 0)
       FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
       WHERE pl.ProductionListStatusID = 1 AND pl.ProductionListTypeID = 1 AND NOT (pl.ProductionListID <=> ProductionListID)
         AND pli.ProductID = f.ProductID AND pli.ProductOptionID <=> f.ProductOptionID AND pli.StockLocationID = f.StockLocationID);
  DELETE FROM tmp_PickFree WHERE FreeQty <= 0;
  CREATE TEMPORARY TABLE tmp_Pick AS
  SELECT a.ProductID, a.ProductOptionID, a.StockLocationID, LEAST(a.FreeQty, a.RequiredQty - a.BeforeQty) AS PickQty
  FROM (SELECT n.ProductID, n.ProductOptionID, f.StockLocationID, f.FreeQty, n.RequiredQty,
               SUM(f.FreeQty) OVER (PARTITION BY n.ProductID, n.ProductOptionID
                                    ORDER BY (f.StockLocationID <=> p.DefaultStockLocationID) DESC, f.FreeQty DESC, f.StockLocationID
                                    ROWS UNBOUNDED PRECEDING) - f.FreeQty AS BeforeQty
        FROM tmp_PickNeed n
        JOIN tmp_PickFree f ON f.ProductID = n.ProductID AND f.ProductOptionID <=> n.ProductOptionID
        JOIN Product p ON p.ProductID = n.ProductID) a
  WHERE a.RequiredQty - a.BeforeQty > 0;
  DROP TEMPORARY TABLE tmp_PickNeed, tmp_PickFree;
  IF NOT EXISTS (SELECT 1 FROM tmp_Pick) THEN
    DROP TEMPORARY TABLE tmp_Pick;
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*There is no stock available for what this Job still requires';
  END IF;
  IF ProductionListID IS NULL THEN
    INSERT INTO ProductionList (ProductionListNo, JobID, ProductionListTypeID, ProductionListStatusID, ProductionDate, AddedByUID)
    SELECT COALESCE(MAX(x.ProductionListNo), 0) + 1, JobID, 1, 1, NOW(), fn_CurrentDBUserID() FROM ProductionList x;
    SET ProductionListID = LAST_INSERT_ID();
  ELSE
    DELETE FROM ProductionListItem WHERE ProductionListItem.ProductionListID = ProductionListID;
    UPDATE ProductionList pl SET pl.ProductionDate = NOW(), pl.UpdatedByUID = fn_CurrentDBUserID(), pl.UpdatedDateTime = NOW()
    WHERE pl.ProductionListID = ProductionListID;
  END IF;
  INSERT INTO ProductionListItem (ProductionListID, ProductID, ProductOptionID, StockLocationID, ItemQty, ActualItemQty)
  SELECT ProductionListID, t.ProductID, t.ProductOptionID, t.StockLocationID, t.PickQty, t.PickQty FROM tmp_Pick t;
  DROP TEMPORARY TABLE tmp_Pick;
END$$

-- Makes (or remakes) a list of what a job has taken into production, to return to stock.
CREATE PROCEDURE usp_ProcessProductionList_GenerateReturnToStock(IN JobID INT, INOUT ProductionListID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job was not found';
  END IF;
  DROP TEMPORARY TABLE IF EXISTS tmp_Return;
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  CREATE TEMPORARY TABLE tmp_Return AS
  SELECT u.ProductID, u.ProductOptionID, u.UsedQty,
         COALESCE(p.DefaultStockLocationID,
                  (SELECT pli.StockLocationID FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
                   WHERE pl.JobID = JobID AND pl.ProductionListTypeID = 1 AND pli.ProductID = u.ProductID
                     AND pli.ProductOptionID <=> u.ProductOptionID ORDER BY pli.ProductionListItemID DESC LIMIT 1)) AS StockLocationID
  FROM (SELECT pli.ProductID, pli.ProductOptionID,
               SUM(CASE pl.ProductionListTypeID WHEN 1 THEN 1 ELSE -1 END * COALESCE(pli.ActualItemQty, 0)) AS UsedQty
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.JobID = JobID AND pl.ProductionListStatusID = 2
        GROUP BY pli.ProductID, pli.ProductOptionID) u
  JOIN Product p ON p.ProductID = u.ProductID
  WHERE u.UsedQty > 0;
  IF NOT EXISTS (SELECT 1 FROM tmp_Return) THEN
    DROP TEMPORARY TABLE tmp_Return;
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Job has taken no stock that could be returned';
  END IF;
  SET ProductionListID = (SELECT pl.ProductionListID FROM ProductionList pl WHERE pl.JobID = JobID
                          AND pl.ProductionListStatusID = 1 AND pl.ProductionListTypeID = 2 ORDER BY pl.ProductionListID LIMIT 1);
  IF ProductionListID IS NULL THEN
    INSERT INTO ProductionList (ProductionListNo, JobID, ProductionListTypeID, ProductionListStatusID, ProductionDate, AddedByUID)
    SELECT COALESCE(MAX(x.ProductionListNo), 0) + 1, JobID, 2, 1, NOW(), fn_CurrentDBUserID() FROM ProductionList x;
    SET ProductionListID = LAST_INSERT_ID();
  ELSE
    DELETE FROM ProductionListItem WHERE ProductionListItem.ProductionListID = ProductionListID;
  END IF;
  INSERT INTO ProductionListItem (ProductionListID, ProductID, ProductOptionID, StockLocationID, ItemQty, ActualItemQty)
  SELECT ProductionListID, t.ProductID, t.ProductOptionID, t.StockLocationID, t.UsedQty, 0 FROM tmp_Return t;
  DROP TEMPORARY TABLE tmp_Return;
END$$

-- Confirms a list: the picked quantities leave stock (or the returned ones come back) as
-- production-list movements, and the job's status follows.
CREATE PROCEDURE usp_ProcessProductionList_Confirm(IN ProductionListID INT)
BEGIN
  DECLARE v_TypeID INT; DECLARE v_JobID INT; DECLARE v_No INT; DECLARE v_Done INT DEFAULT 0;
  DECLARE v_ProductID INT; DECLARE v_ProductOptionID INT; DECLARE v_StockLocationID INT; DECLARE v_MovementID INT;
  DECLARE cItems CURSOR FOR
    SELECT m.ProductID, m.ProductOptionID, m.StockLocationID, m.MovementID FROM Movement m
    JOIN ProductionListItem pli ON pli.ProductionListItemID = m.ProductionListItemID WHERE pli.ProductionListID = ProductionListID;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_Done = 1;
  SELECT pl.ProductionListTypeID, pl.JobID, pl.ProductionListNo INTO v_TypeID, v_JobID, v_No
  FROM ProductionList pl WHERE pl.ProductionListID = ProductionListID AND pl.ProductionListStatusID = 1;
  IF v_TypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only an unconfirmed Production List can be confirmed';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM ProductionListItem pli WHERE pli.ProductionListID = ProductionListID AND pli.ActualItemQty > 0) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*There are no quantities on this Production List to confirm';
  END IF;
  IF EXISTS (SELECT 1 FROM ProductionListItem pli WHERE pli.ProductionListID = ProductionListID AND pli.ActualItemQty > 0
             AND pli.StockLocationID IS NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Every item with a quantity needs a Stock Location';
  END IF;
  IF v_TypeID = 1 AND EXISTS (SELECT 1 FROM (SELECT pli.ProductID, pli.ProductOptionID, pli.StockLocationID, SUM(pli.ActualItemQty) AS Qty
                                             FROM ProductionListItem pli WHERE pli.ProductionListID = ProductionListID AND pli.ActualItemQty > 0
                                             GROUP BY pli.ProductID, pli.ProductOptionID, pli.StockLocationID) x
                              WHERE x.Qty > ufn_StockQty(x.ProductID, x.ProductOptionID, x.StockLocationID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*There is not enough stock to confirm this Production List';
  END IF;
  IF v_TypeID = 2 AND EXISTS (SELECT 1 FROM ProductionListItem pli WHERE pli.ProductionListID = ProductionListID
                              AND pli.ActualItemQty > ufn_JobUsedQty(v_JobID, pli.ProductID, pli.ProductOptionID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*More cannot be returned than the Job has taken';
  END IF;
  INSERT INTO Movement (MovementTypeID, MovementDateTime, ProductID, ProductOptionID, StockLocationID, ItemQty, Notes,
                        ProductionListItemID, IsCurrent, AddedByUID)
  SELECT 10, NOW(), pli.ProductID, pli.ProductOptionID, pli.StockLocationID,
         CASE v_TypeID WHEN 1 THEN -pli.ActualItemQty ELSE pli.ActualItemQty END,
         CONCAT('Production List ', v_No), pli.ProductionListItemID, 1, fn_CurrentDBUserID()
  FROM ProductionListItem pli WHERE pli.ProductionListID = ProductionListID AND pli.ActualItemQty > 0;
  UPDATE ProductionList pl SET pl.ProductionListStatusID = 2, pl.ConfirmedByUID = fn_CurrentDBUserID(), pl.ConfirmedDateTime = NOW()
  WHERE pl.ProductionListID = ProductionListID;
  -- Current stock and the jobs' stock allocations follow the movements (stock-lookups procedures).
  OPEN cItems;
  items: LOOP
    FETCH cItems INTO v_ProductID, v_ProductOptionID, v_StockLocationID, v_MovementID;
    IF v_Done = 1 THEN LEAVE items; END IF;
    CALL usp_StockRefreshCurrentStock(v_ProductID, v_ProductOptionID, v_StockLocationID);
    CALL usp_StockAllocationBalance(v_ProductID, v_ProductOptionID, 6, NULL, v_MovementID);
  END LOOP;
  CLOSE cItems;
  CALL usp_ProcessJob_CalcTotals(v_JobID);
END$$

-- ---------------------------------------------------------------- Team roles and timesheets
CREATE PROCEDURE usp_GetTeamRole(IN IsActive TINYINT(1))
BEGIN
  SELECT tr.TeamRoleID, tr.TeamRoleName, tr.HourlyRate, tr.IsActive
  FROM TeamRole tr WHERE (COALESCE(IsActive, 0) = 0 OR tr.IsActive = 1) ORDER BY tr.TeamRoleName;
END$$

CREATE PROCEDURE usp_SaveTeamRole(IN HourlyRate DECIMAL(19,4), IN IsActive TINYINT(1), INOUT TeamRoleID INT, IN TeamRoleName VARCHAR(100))
BEGIN
  IF TRIM(COALESCE(TeamRoleName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Team Role Name is required';
  END IF;
  IF COALESCE(HourlyRate, 0) < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Hourly Rate cannot be negative';
  END IF;
  IF COALESCE(TeamRoleID, 0) = 0 THEN
    INSERT INTO TeamRole (TeamRoleName, HourlyRate, IsActive) VALUES (TeamRoleName, HourlyRate, COALESCE(IsActive, 1));
    SET TeamRoleID = LAST_INSERT_ID();
  ELSE
    UPDATE TeamRole tr SET tr.TeamRoleName = TeamRoleName, tr.HourlyRate = HourlyRate, tr.IsActive = COALESCE(IsActive, 1)
    WHERE tr.TeamRoleID = TeamRoleID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteTeamRole(IN TeamRoleID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Timesheet t WHERE t.TeamRoleID = TeamRoleID) OR EXISTS (SELECT 1 FROM DBUser u WHERE u.TeamRoleID = TeamRoleID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Team Role is in use and cannot be deleted';
  END IF;
  DELETE FROM TeamRole WHERE TeamRole.TeamRoleID = TeamRoleID;
END$$

CREATE PROCEDURE usp_GetTimesheet(IN DateFrom DATE, IN DateTo DATE, IN ClientID INT, IN ItemTypeID INT, IN JobID INT, IN TeamMemberUID INT)
BEGIN
  SELECT t.TimesheetID, t.JobID, ufn_JobFullName(t.JobID) AS JobFullName, j.ClientID, t.ItemTypeID, it.ItemTypeName,
         t.TeamMemberUID, u.DisplayName AS TeamMemberUserDisplayName, t.TeamRoleID, tr.TeamRoleName,
         t.TimesheetDate, t.TimesheetHours, t.HourlyRate, t.TimesheetHours * COALESCE(t.HourlyRate, 0) AS LineCost, t.Notes,
         CONCAT_WS(' ', lu.DisplayName, DATE_FORMAT(t.LastUpdatedDateTime, '%d/%m/%Y %H:%i')) AS LastUpdatedText
  FROM Timesheet t
  JOIN Job j ON j.JobID = t.JobID
  LEFT JOIN ItemType it ON it.ItemTypeID = t.ItemTypeID
  LEFT JOIN DBUser u ON u.DBUserID = t.TeamMemberUID
  LEFT JOIN DBUser lu ON lu.DBUserID = t.LastUpdatedByUID
  LEFT JOIN TeamRole tr ON tr.TeamRoleID = t.TeamRoleID
  WHERE (DateFrom IS NULL OR t.TimesheetDate >= DateFrom)
    AND (DateTo IS NULL OR t.TimesheetDate <= DateTo)
    AND (ClientID IS NULL OR j.ClientID = ClientID)
    AND (ItemTypeID IS NULL OR t.ItemTypeID = ItemTypeID)
    AND (JobID IS NULL OR t.JobID = JobID)
    AND (TeamMemberUID IS NULL OR t.TeamMemberUID = TeamMemberUID)
  ORDER BY t.TimesheetDate DESC, t.TimesheetID DESC;
END$$

-- The hourly rate is the team role's at the time the hours are saved.
CREATE PROCEDURE usp_SaveTimesheet(IN ItemTypeID INT, IN JobID INT, IN Notes TEXT, IN TeamMemberUID INT, IN TeamRoleID INT, IN TimesheetDate DATE, IN TimesheetHours DECIMAL(18,4), INOUT TimesheetID INT)
BEGIN
  DECLARE v_TeamRoleID INT;
  IF JobID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Job is required';
  END IF;
  IF TimesheetDate IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Date is required';
  END IF;
  IF COALESCE(TimesheetHours, 0) <= 0 OR TimesheetHours > 24 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Hours must be more than 0 and no more than 24';
  END IF;
  SET v_TeamRoleID = COALESCE(TeamRoleID, (SELECT u.TeamRoleID FROM DBUser u WHERE u.DBUserID = TeamMemberUID));
  IF COALESCE(TimesheetID, 0) = 0 THEN
    INSERT INTO Timesheet (JobID, ItemTypeID, TeamMemberUID, TeamRoleID, TimesheetDate, TimesheetHours, HourlyRate, Notes,
                           LastUpdatedByUID, LastUpdatedDateTime)
    VALUES (JobID, ItemTypeID, TeamMemberUID, v_TeamRoleID, TimesheetDate, TimesheetHours,
            (SELECT tr.HourlyRate FROM TeamRole tr WHERE tr.TeamRoleID = v_TeamRoleID), Notes, fn_CurrentDBUserID(), NOW());
    SET TimesheetID = LAST_INSERT_ID();
  ELSE
    UPDATE Timesheet t SET t.JobID = JobID, t.ItemTypeID = ItemTypeID, t.TeamMemberUID = TeamMemberUID,
      t.HourlyRate = CASE WHEN t.TeamRoleID <=> v_TeamRoleID THEN t.HourlyRate
                          ELSE (SELECT tr.HourlyRate FROM TeamRole tr WHERE tr.TeamRoleID = v_TeamRoleID) END,
      t.TeamRoleID = v_TeamRoleID, t.TimesheetDate = TimesheetDate, t.TimesheetHours = TimesheetHours, t.Notes = Notes,
      t.LastUpdatedByUID = fn_CurrentDBUserID(), t.LastUpdatedDateTime = NOW()
    WHERE t.TimesheetID = TimesheetID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteTimesheet(IN TimesheetID INT)
BEGIN
  DELETE FROM Timesheet WHERE Timesheet.TimesheetID = TimesheetID;
END$$

-- ---------------------------------------------------------------- Job costs
CREATE PROCEDURE usp_GetCostType()
BEGIN
  SELECT ct.CostTypeID, ct.CostTypeName FROM CostType ct ORDER BY ct.CostTypeID;
END$$

-- A job's costs line by line: stock taken into production, labour by team role, and its share
-- of purchase order delivery charges.
CREATE PROCEDURE usp_GetJob_Cost(IN ClientID INT, IN CostTypeID INT, IN JobID INT)
BEGIN
  SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
  SELECT x.*, ct.CostTypeName
  FROM (
    SELECT 1 AS CostTypeID, u.JobID, j.ClientID, p.ProductName, po.ProductOptionName, pt.ProductTypeName,
           u.UsedQty AS ItemQty, CAST(NULL AS CHAR(100)) AS TeamRoleName, CAST(NULL AS DECIMAL(18,4)) AS TimesheetHours,
           u.UsedQty * ufn_ItemPrice(u.ProductID) AS TotalCost
    FROM (SELECT pl.JobID, pli.ProductID, pli.ProductOptionID,
                 SUM(CASE pl.ProductionListTypeID WHEN 1 THEN 1 ELSE -1 END * COALESCE(pli.ActualItemQty, 0)) AS UsedQty
          FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
          WHERE pl.ProductionListStatusID = 2 GROUP BY pl.JobID, pli.ProductID, pli.ProductOptionID) u
    JOIN Job j ON j.JobID = u.JobID
    JOIN Product p ON p.ProductID = u.ProductID
    JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
    LEFT JOIN ProductOption po ON po.ProductOptionID = u.ProductOptionID
    WHERE u.UsedQty <> 0
    UNION ALL
    SELECT 2, t.JobID, j.ClientID, NULL, NULL, NULL, NULL, tr.TeamRoleName, SUM(t.TimesheetHours),
           SUM(t.TimesheetHours * COALESCE(t.HourlyRate, 0))
    FROM Timesheet t JOIN Job j ON j.JobID = t.JobID LEFT JOIN TeamRole tr ON tr.TeamRoleID = t.TeamRoleID
    GROUP BY t.JobID, j.ClientID, tr.TeamRoleName
    UNION ALL
    SELECT 3, j.JobID, j.ClientID, ufn_PurchaseOrderNoText(po2.PurchaseOrderNo), NULL, NULL, NULL, NULL, NULL,
           po2.DeliveryExcVAT * d.JobValue / NULLIF(po2.GoodsExcVAT, 0)
    FROM (SELECT sa.JobID, l.PurchaseOrderID, SUM(sa.ItemQty * l.ItemPrice) AS JobValue
          FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
          WHERE sa.JobID IS NOT NULL GROUP BY sa.JobID, l.PurchaseOrderID HAVING SUM(sa.ItemQty) > 0) d
    JOIN Job j ON j.JobID = d.JobID
    JOIN PurchaseOrder po2 ON po2.PurchaseOrderID = d.PurchaseOrderID
    WHERE po2.OrderStatusID <> 8 AND po2.DeliveryExcVAT <> 0
  ) x
  JOIN CostType ct ON ct.CostTypeID = x.CostTypeID
  WHERE (ClientID IS NULL OR x.ClientID = ClientID)
    AND (CostTypeID IS NULL OR x.CostTypeID = CostTypeID)
    AND (JobID IS NULL OR x.JobID = JobID)
  ORDER BY x.JobID, x.CostTypeID, x.ProductTypeName, x.ProductName, x.TeamRoleName;
END$$

CREATE PROCEDURE usp_GetJob_CostSummary(IN JobCompletionDateFrom DATE, IN JobCompletionDateTo DATE, IN JobStartDateFrom DATE, IN JobStartDateTo DATE, IN ClientID INT, IN JobStatusID INT)
BEGIN
  SELECT x.*, x.ProductCost + x.LabourCost + x.DeliveryCost AS TotalCost
  FROM (SELECT j.JobID, j.JobNo, j.ClientID, c.ClientName, j.JobStatusID, js.JobStatusName, j.StartDate, j.CompletionDate,
               ufn_JobStockCost(j.JobID) AS ProductCost, ufn_JobLabourCost(j.JobID) AS LabourCost,
               ufn_JobDeliveryCost(j.JobID) AS DeliveryCost,
               CASE j.JobStatusID WHEN 1 THEN 6 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 7 WHEN 5 THEN 4 WHEN 6 THEN 9 END AS TrafficLightID
        FROM Job j
        JOIN JobStatus js ON js.JobStatusID = j.JobStatusID
        LEFT JOIN Client c ON c.ClientID = j.ClientID
        WHERE (JobCompletionDateFrom IS NULL OR j.CompletionDate >= JobCompletionDateFrom)
          AND (JobCompletionDateTo IS NULL OR j.CompletionDate <= JobCompletionDateTo)
          AND (JobStartDateFrom IS NULL OR j.StartDate >= JobStartDateFrom)
          AND (JobStartDateTo IS NULL OR j.StartDate <= JobStartDateTo)
          AND (ClientID IS NULL OR j.ClientID = ClientID)
          AND (JobStatusID IS NULL OR j.JobStatusID = JobStatusID OR (JobStatusID = -1 AND j.JobStatusID NOT IN (3, 4)))) x
  ORDER BY x.JobNo DESC;
END$$

DELIMITER ;
