-- Procedures of the products-purchasing domain, named and with parameters as the DAL silos
-- call them. fn_CurrentDBUserID() (permissions) gives the DBUser of the session's login.
DELIMITER $$

-- Result columns go to the program as typed: a flag must come back as a bit (TINYINT(1)) and a
-- count or ID as a 4-byte integer, which plain expressions in MariaDB are not.
CREATE FUNCTION ufn_ToBit(v BIGINT) RETURNS TINYINT(1) DETERMINISTIC
RETURN v <> 0$$

CREATE FUNCTION ufn_ToInt(v BIGINT) RETURNS INT DETERMINISTIC
RETURN v$$

-- Stock on hand of a product (option) at a stock location (NULL: every location), from the
-- current movements.
CREATE FUNCTION ufn_StockQty(p_ProductID INT, p_ProductOptionID INT, p_StockLocationID INT)
RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
BEGIN
  RETURN (SELECT COALESCE(SUM(m.ItemQty), 0) FROM Movement m
          WHERE m.IsCurrent = 1 AND m.ProductID = p_ProductID
            AND (m.ProductOptionID <=> p_ProductOptionID)
            AND (p_StockLocationID IS NULL OR m.StockLocationID = p_StockLocationID));
END$$

-- The preferred (current) supplier code of a product.
CREATE FUNCTION ufn_ProductCode(p_ProductID INT)
RETURNS VARCHAR(100) NOT DETERMINISTIC READS SQL DATA
BEGIN
  RETURN (SELECT sp.ProductCode FROM SupplierProduct sp
          WHERE sp.ProductID = p_ProductID AND sp.IsActive = 1
          ORDER BY sp.IsCurrent DESC, sp.SupplierProductID LIMIT 1);
END$$

CREATE FUNCTION ufn_PurchaseOrderNoText(p_PurchaseOrderNo INT)
RETURNS VARCHAR(20) DETERMINISTIC
RETURN CONCAT('PO', LPAD(p_PurchaseOrderNo, 5, '0'))$$

CREATE FUNCTION ufn_LastUpdatedText(p_UID INT, p_DateTime DATETIME)
RETURNS VARCHAR(200) NOT DETERMINISTIC READS SQL DATA
RETURN CONCAT_WS(' ', (SELECT u.DisplayName FROM DBUser u WHERE u.DBUserID = p_UID),
                 DATE_FORMAT(p_DateTime, '%d/%m/%Y %H:%i'))$$

-- ---------------------------------------------------------------- Manufacturer
CREATE PROCEDURE usp_GetManufacturer(IN IsActive TINYINT(1))
BEGIN
  SELECT m.ManufacturerID, m.ManufacturerName, m.IsActive
  FROM Manufacturer m
  WHERE (COALESCE(IsActive, 0) = 0 OR m.IsActive = 1)
  ORDER BY m.ManufacturerName;
END$$

CREATE PROCEDURE usp_SaveManufacturer(IN IsActive TINYINT(1), INOUT ManufacturerID INT, IN ManufacturerName VARCHAR(100))
BEGIN
  IF TRIM(COALESCE(ManufacturerName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Manufacturer Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM Manufacturer m WHERE m.ManufacturerName = ManufacturerName
             AND NOT (m.ManufacturerID <=> ManufacturerID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Manufacturer already exists';
  END IF;
  IF COALESCE(ManufacturerID, 0) = 0 THEN
    INSERT INTO Manufacturer (ManufacturerName, IsActive) VALUES (ManufacturerName, COALESCE(IsActive, 1));
    SET ManufacturerID = LAST_INSERT_ID();
  ELSE
    UPDATE Manufacturer m SET m.ManufacturerName = ManufacturerName, m.IsActive = COALESCE(IsActive, 1)
    WHERE m.ManufacturerID = ManufacturerID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteManufacturer(IN ManufacturerID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Quote q WHERE q.ManufacturerID = ManufacturerID)
     OR EXISTS (SELECT 1 FROM Job j WHERE j.ManufacturerID = ManufacturerID)
     OR EXISTS (SELECT 1 FROM VehicleModel v WHERE v.ManufacturerID = ManufacturerID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Manufacturer is in use and cannot be deleted';
  END IF;
  DELETE FROM Manufacturer WHERE Manufacturer.ManufacturerID = ManufacturerID;
END$$

-- ---------------------------------------------------------------- ProductType
CREATE PROCEDURE usp_GetProductType(IN IsActive TINYINT(1), IN IsNotProductSelection TINYINT(1))
BEGIN
  SELECT pt.ProductTypeID, pt.ProductTypeName, pt.HasProductOption, pt.IsActive,
         ufn_ToBit(pt.ProductTypeID <> 3) AS IsNotProductSelection
  FROM ProductType pt
  WHERE (COALESCE(IsActive, 0) = 0 OR pt.IsActive = 1)
    AND (COALESCE(IsNotProductSelection, 0) = 0 OR pt.ProductTypeID <> 3)
  ORDER BY pt.ProductTypeName;
END$$

CREATE PROCEDURE usp_SaveProductType(IN HasProductOption TINYINT(1), IN IsActive TINYINT(1), INOUT ProductTypeID INT, IN ProductTypeName VARCHAR(100))
BEGIN
  IF TRIM(COALESCE(ProductTypeName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Type Name is required';
  END IF;
  IF COALESCE(ProductTypeID, 0) = 0 THEN
    INSERT INTO ProductType (ProductTypeName, HasProductOption, IsActive)
    VALUES (ProductTypeName, COALESCE(HasProductOption, 0), COALESCE(IsActive, 1));
    SET ProductTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE ProductType pt SET pt.ProductTypeName = ProductTypeName,
      pt.HasProductOption = COALESCE(HasProductOption, 0), pt.IsActive = COALESCE(IsActive, 1)
    WHERE pt.ProductTypeID = ProductTypeID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteProductType(IN ProductTypeID INT)
BEGIN
  IF ProductTypeID = 3 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Product Selection type cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM Product p WHERE p.ProductTypeID = ProductTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Product Type is in use and cannot be deleted';
  END IF;
  DELETE FROM ProductType WHERE ProductType.ProductTypeID = ProductTypeID;
END$$

-- ---------------------------------------------------------------- Product
CREATE PROCEDURE usp_GetProduct(IN ProductID INT)
BEGIN
  SELECT p.ProductID, p.ProductNo, p.ProductName,
         CONCAT(p.ProductName, ' (', p.ProductNo, ')') AS ProductFullName,
         ufn_ProductCode(p.ProductID) AS ProductCode,
         p.ProductTypeID, pt.ProductTypeName, pt.HasProductOption,
         p.ClientID, p.EndClientID, p.DefaultStockLocationID, p.IsActive, p.IsConsumable,
         p.Notes, p.TargetQty,
         ufn_ToInt((SELECT COUNT(*) FROM ProductOption po WHERE po.ProductID = p.ProductID)) AS ProductOptionCount,
         ufn_ToInt((SELECT COUNT(*) FROM ProductSelectionItem psi WHERE psi.ParentProductID = p.ProductID)) AS ProductSelectionItemCount
  FROM Product p
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE (ProductID IS NULL OR p.ProductID = ProductID)
  ORDER BY p.ProductName;
END$$

CREATE PROCEDURE usp_SaveProduct(IN ClientID INT, IN DefaultStockLocationID INT, IN EndClientID INT, IN IsActive TINYINT(1), IN IsConsumable TINYINT(1), IN Notes TEXT, INOUT ProductID INT, IN ProductName VARCHAR(200), IN ProductTypeID INT, IN TargetQty DECIMAL(18,4))
BEGIN
  IF TRIM(COALESCE(ProductName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Name is required';
  END IF;
  IF ProductTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Type is required';
  END IF;
  IF COALESCE(ProductID, 0) = 0 THEN
    INSERT INTO Product (ProductNo, ProductName, ProductTypeID, ClientID, EndClientID, DefaultStockLocationID,
                         IsActive, IsConsumable, Notes, TargetQty)
    SELECT COALESCE(MAX(x.ProductNo), 0) + 1, ProductName, ProductTypeID, ClientID, EndClientID, DefaultStockLocationID,
           COALESCE(IsActive, 1), COALESCE(IsConsumable, 0), Notes, TargetQty
    FROM Product x;
    SET ProductID = LAST_INSERT_ID();
  ELSE
    IF EXISTS (SELECT 1 FROM Product p WHERE p.ProductID = ProductID AND p.ProductTypeID <> ProductTypeID
               AND (p.ProductTypeID = 3 OR ProductTypeID = 3))
       AND (EXISTS (SELECT 1 FROM ProductSelectionItem psi WHERE psi.ParentProductID = ProductID)
            OR EXISTS (SELECT 1 FROM JobProduct jp WHERE jp.ProductID = ProductID)) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Product cannot change to or from a Product Selection once it is in use';
    END IF;
    UPDATE Product p SET p.ProductName = ProductName, p.ProductTypeID = ProductTypeID, p.ClientID = ClientID,
      p.EndClientID = EndClientID, p.DefaultStockLocationID = DefaultStockLocationID,
      p.IsActive = COALESCE(IsActive, 1), p.IsConsumable = COALESCE(IsConsumable, 0),
      p.Notes = Notes, p.TargetQty = TargetQty
    WHERE p.ProductID = ProductID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteProduct(IN ProductID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.ProductID = ProductID)
     OR EXISTS (SELECT 1 FROM JobProduct jp WHERE jp.ProductID = ProductID)
     OR EXISTS (SELECT 1 FROM JobProductItem jpi WHERE jpi.ProductID = ProductID)
     OR EXISTS (SELECT 1 FROM ProductSelectionItem psi WHERE psi.ProductID = ProductID)
     OR EXISTS (SELECT 1 FROM Movement m WHERE m.ProductID = ProductID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Product is in use and cannot be deleted';
  END IF;
  DELETE FROM ProductSelectionItem WHERE ProductSelectionItem.ParentProductID = ProductID;
  DELETE FROM SupplierProduct WHERE SupplierProduct.ProductID = ProductID;
  DELETE FROM ProductOption WHERE ProductOption.ProductID = ProductID;
  DELETE FROM Product WHERE Product.ProductID = ProductID;
END$$

CREATE PROCEDURE usp_GetProduct_List(IN DBSearchText VARCHAR(200), IN IsActive TINYINT(1), IN IsConsumable TINYINT(1), IN IsNotProductSelection TINYINT(1), IN IsProductSelection TINYINT(1), IN ProductTypeID INT, IN SupplierID INT)
BEGIN
  SELECT p.ProductID, p.ProductNo, p.ProductName, ufn_ProductCode(p.ProductID) AS ProductCode,
         p.ProductTypeID, pt.ProductTypeName, p.IsActive, p.IsConsumable,
         ufn_ToBit(p.ProductTypeID = 3) AS IsProductSelection, ufn_ToBit(p.ProductTypeID <> 3) AS IsNotProductSelection,
         p.Notes, LEFT(p.Notes, 100) AS ShortNotes, p.TargetQty,
         sl.StockLocationName AS DefaultStockLocationName,
         SupplierID AS SupplierID
  FROM Product p
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN StockLocation sl ON sl.StockLocationID = p.DefaultStockLocationID
  WHERE (COALESCE(IsActive, 0) = 0 OR p.IsActive = 1)
    AND (COALESCE(IsConsumable, 0) = 0 OR p.IsConsumable = 1)
    AND (COALESCE(IsNotProductSelection, 0) = 0 OR p.ProductTypeID <> 3)
    AND (COALESCE(IsProductSelection, 0) = 0 OR p.ProductTypeID = 3)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (SupplierID IS NULL OR EXISTS (SELECT 1 FROM SupplierProduct sp WHERE sp.ProductID = p.ProductID AND sp.SupplierID = SupplierID))
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
         OR CAST(p.ProductNo AS CHAR) = DBSearchText
         OR EXISTS (SELECT 1 FROM SupplierProduct sp WHERE sp.ProductID = p.ProductID AND sp.ProductCode LIKE CONCAT('%', DBSearchText, '%')))
  ORDER BY p.ProductName;
END$$

CREATE PROCEDURE usp_GetProduct_SimpleList(IN IsActive TINYINT(1), IN ProductTypeID INT)
BEGIN
  SELECT p.ProductID, p.ProductName,
         CONCAT_WS(' - ', p.ProductName, ufn_ProductCode(p.ProductID)) AS ProductNameAndCode,
         p.ProductTypeID, pt.HasProductOption, p.IsActive
  FROM Product p
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE (COALESCE(IsActive, 0) = 0 OR p.IsActive = 1)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
  ORDER BY p.ProductName;
END$$

-- ---------------------------------------------------------------- ProductOption
CREATE PROCEDURE usp_GetProductOption(IN IsActive TINYINT(1), IN ProductID INT, IN ProductOptionID INT, IN SupplierProductID INT)
BEGIN
  SELECT po.ProductOptionID, po.ProductID, po.ProductOptionName, po.IsActive,
         CONCAT(p.ProductName, ' - ', po.ProductOptionName) AS ProductFullName,
         SupplierProductID AS SupplierProductID
  FROM ProductOption po
  JOIN Product p ON p.ProductID = po.ProductID
  WHERE (COALESCE(IsActive, 0) = 0 OR po.IsActive = 1)
    AND (ProductID IS NULL OR po.ProductID = ProductID)
    AND (ProductOptionID IS NULL OR po.ProductOptionID = ProductOptionID)
    AND (SupplierProductID IS NULL OR po.ProductID = (SELECT sp.ProductID FROM SupplierProduct sp WHERE sp.SupplierProductID = SupplierProductID))
  ORDER BY po.ProductOptionName;
END$$

CREATE PROCEDURE usp_SaveProductOption(IN IsActive TINYINT(1), IN ProductID INT, INOUT ProductOptionID INT, IN ProductOptionName VARCHAR(200))
BEGIN
  IF TRIM(COALESCE(ProductOptionName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Option Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM ProductOption po WHERE po.ProductID = ProductID AND po.ProductOptionName = ProductOptionName
             AND NOT (po.ProductOptionID <=> ProductOptionID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Product Option already exists for the Product';
  END IF;
  IF COALESCE(ProductOptionID, 0) = 0 THEN
    INSERT INTO ProductOption (ProductID, ProductOptionName, IsActive) VALUES (ProductID, ProductOptionName, COALESCE(IsActive, 1));
    SET ProductOptionID = LAST_INSERT_ID();
  ELSE
    UPDATE ProductOption po SET po.ProductOptionName = ProductOptionName, po.IsActive = COALESCE(IsActive, 1)
    WHERE po.ProductOptionID = ProductOptionID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteProductOption(IN ProductOptionID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.ProductOptionID = ProductOptionID)
     OR EXISTS (SELECT 1 FROM JobProductItem j WHERE j.ProductOptionID = ProductOptionID)
     OR EXISTS (SELECT 1 FROM JobProduct j WHERE j.ProductOptionID = ProductOptionID)
     OR EXISTS (SELECT 1 FROM ProductSelectionItem psi WHERE psi.ProductOptionID = ProductOptionID)
     OR EXISTS (SELECT 1 FROM Movement m WHERE m.ProductOptionID = ProductOptionID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Product Option is in use and cannot be deleted';
  END IF;
  DELETE FROM ProductOption WHERE ProductOption.ProductOptionID = ProductOptionID;
END$$

-- ---------------------------------------------------------------- ProductSelectionItem (kit items)
CREATE PROCEDURE usp_GetProductSelectionItem(IN ParentProductID INT, IN ProductTypeID INT)
BEGIN
  SELECT psi.ProductSelectionItemID, psi.ParentProductID, psi.ProductID, psi.ProductOptionID, psi.ItemQty,
         p.ProductName, po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName, p.IsConsumable,
         ufn_LastUpdatedText(psi.LastUpdatedByUID, psi.LastUpdatedDateTime) AS LastUpdatedText
  FROM ProductSelectionItem psi
  JOIN Product p ON p.ProductID = psi.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = psi.ProductOptionID
  WHERE (ParentProductID IS NULL OR psi.ParentProductID = ParentProductID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
  ORDER BY pt.ProductTypeName, p.ProductName;
END$$

CREATE PROCEDURE usp_SaveProductSelectionItem(IN ItemQty DECIMAL(18,4), IN ParentProductID INT, IN ProductID INT, IN ProductOptionID INT, INOUT ProductSelectionItemID INT)
BEGIN
  IF ProductID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product is required';
  END IF;
  IF COALESCE(ItemQty, 0) <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Quantity must be greater than zero';
  END IF;
  IF ProductID = ParentProductID OR EXISTS (SELECT 1 FROM Product p WHERE p.ProductID = ProductID AND p.ProductTypeID = 3) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Product Selection cannot contain a Product Selection';
  END IF;
  IF ProductOptionID IS NULL AND EXISTS (SELECT 1 FROM Product p JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
                                         WHERE p.ProductID = ProductID AND pt.HasProductOption = 1
                                           AND EXISTS (SELECT 1 FROM ProductOption o WHERE o.ProductID = p.ProductID AND o.IsActive = 1)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Option is required for this Product';
  END IF;
  IF COALESCE(ProductSelectionItemID, 0) = 0 THEN
    INSERT INTO ProductSelectionItem (ParentProductID, ProductID, ProductOptionID, ItemQty, LastUpdatedByUID, LastUpdatedDateTime)
    VALUES (ParentProductID, ProductID, ProductOptionID, ItemQty, fn_CurrentDBUserID(), NOW());
    SET ProductSelectionItemID = LAST_INSERT_ID();
  ELSE
    UPDATE ProductSelectionItem psi SET psi.ProductID = ProductID, psi.ProductOptionID = ProductOptionID,
      psi.ItemQty = ItemQty, psi.LastUpdatedByUID = fn_CurrentDBUserID(), psi.LastUpdatedDateTime = NOW()
    WHERE psi.ProductSelectionItemID = ProductSelectionItemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteProductSelectionItem(IN ProductSelectionItemID INT)
BEGIN
  DELETE FROM ProductSelectionItem WHERE ProductSelectionItem.ProductSelectionItemID = ProductSelectionItemID;
END$$

-- Copies a product selection (its product row and items) under a new name.
CREATE PROCEDURE usp_ProcessProductSelection_Copy(IN ClientID INT, IN EndClientID INT, INOUT NewProductID INT, IN NewProductName VARCHAR(200), IN ProductID INT)
BEGIN
  IF TRIM(COALESCE(NewProductName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*New Product Name is required';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM Product p WHERE p.ProductID = ProductID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Product Selection to copy was not found';
  END IF;
  INSERT INTO Product (ProductNo, ProductName, ProductTypeID, ClientID, EndClientID, DefaultStockLocationID,
                       IsActive, IsConsumable, Notes, TargetQty)
  SELECT (SELECT COALESCE(MAX(x.ProductNo), 0) + 1 FROM Product x), NewProductName, p.ProductTypeID, ClientID, EndClientID,
         p.DefaultStockLocationID, 1, p.IsConsumable, p.Notes, p.TargetQty
  FROM Product p WHERE p.ProductID = ProductID;
  SET NewProductID = LAST_INSERT_ID();
  INSERT INTO ProductSelectionItem (ParentProductID, ProductID, ProductOptionID, ItemQty, LastUpdatedByUID, LastUpdatedDateTime)
  SELECT NewProductID, psi.ProductID, psi.ProductOptionID, psi.ItemQty, fn_CurrentDBUserID(), NOW()
  FROM ProductSelectionItem psi WHERE psi.ParentProductID = ProductID;
END$$

-- ---------------------------------------------------------------- SupplierType
CREATE PROCEDURE usp_GetSupplierType(IN IsActive TINYINT(1))
BEGIN
  SELECT st.SupplierTypeID, st.SupplierTypeName, st.IsActive
  FROM SupplierType st
  WHERE (COALESCE(IsActive, 0) = 0 OR st.IsActive = 1)
  ORDER BY st.SupplierTypeName;
END$$

CREATE PROCEDURE usp_SaveSupplierType(IN IsActive TINYINT(1), INOUT SupplierTypeID INT, IN SupplierTypeName VARCHAR(100))
BEGIN
  IF TRIM(COALESCE(SupplierTypeName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Supplier Type Name is required';
  END IF;
  IF COALESCE(SupplierTypeID, 0) = 0 THEN
    INSERT INTO SupplierType (SupplierTypeName, IsActive) VALUES (SupplierTypeName, COALESCE(IsActive, 1));
    SET SupplierTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE SupplierType st SET st.SupplierTypeName = SupplierTypeName, st.IsActive = COALESCE(IsActive, 1)
    WHERE st.SupplierTypeID = SupplierTypeID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteSupplierType(IN SupplierTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Supplier s WHERE s.SupplierTypeID = SupplierTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Supplier Type is in use and cannot be deleted';
  END IF;
  DELETE FROM SupplierType WHERE SupplierType.SupplierTypeID = SupplierTypeID;
END$$

-- ---------------------------------------------------------------- Supplier
CREATE PROCEDURE usp_GetSupplier(IN SupplierID INT)
BEGIN
  SELECT s.SupplierID, s.SupplierName, s.SupplierTypeID, st.SupplierTypeName, s.IsActive,
         s.MainAddressID, a.Address1, a.Address2, a.Address3, a.Town, a.County, a.Postcode, a.Country,
         s.MainFax, s.MainPhone, s.Notes, s.SageAccountRef, s.VATNo,
         kc.KeyContactName, kc.EmailAddress AS KeyContactEmail, kc.OfficePhone AS KeyContactPhone,
         ufn_ToInt((SELECT COUNT(*) FROM Contact c WHERE c.SupplierID = s.SupplierID)) AS ContactCount,
         ufn_ToInt((SELECT COUNT(*) FROM ContactLog cl WHERE cl.SupplierID = s.SupplierID)) AS ContactLogCount
  FROM Supplier s
  LEFT JOIN SupplierType st ON st.SupplierTypeID = s.SupplierTypeID
  LEFT JOIN Address a ON a.AddressID = s.MainAddressID
  LEFT JOIN (SELECT c.SupplierID, CONCAT_WS(' ', c.FirstName, c.LastName) AS KeyContactName, c.EmailAddress, c.OfficePhone,
                    ROW_NUMBER() OVER (PARTITION BY c.SupplierID ORDER BY c.ContactID) AS rn
             FROM Contact c WHERE c.SupplierID IS NOT NULL AND c.IsKeyContact = 1 AND c.IsActive = 1) kc
         ON kc.SupplierID = s.SupplierID AND kc.rn = 1
  WHERE (SupplierID IS NULL OR s.SupplierID = SupplierID)
  ORDER BY s.SupplierName;
END$$

CREATE PROCEDURE usp_SaveSupplier(IN IsActive TINYINT(1), IN MainAddressID INT, IN MainFax VARCHAR(50), IN MainPhone VARCHAR(50), IN Notes TEXT, IN SageAccountRef VARCHAR(50), INOUT SupplierID INT, IN SupplierName VARCHAR(200), IN SupplierTypeID INT, IN VATNo VARCHAR(50))
BEGIN
  IF TRIM(COALESCE(SupplierName, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Supplier Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM Supplier s WHERE s.SupplierName = SupplierName AND NOT (s.SupplierID <=> SupplierID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Supplier with this name already exists';
  END IF;
  IF COALESCE(SupplierID, 0) = 0 THEN
    INSERT INTO Supplier (SupplierName, SupplierTypeID, IsActive, MainAddressID, MainFax, MainPhone, Notes, SageAccountRef, VATNo)
    VALUES (SupplierName, SupplierTypeID, COALESCE(IsActive, 1), MainAddressID, MainFax, MainPhone, Notes, SageAccountRef, VATNo);
    SET SupplierID = LAST_INSERT_ID();
  ELSE
    UPDATE Supplier s SET s.SupplierName = SupplierName, s.SupplierTypeID = SupplierTypeID, s.IsActive = COALESCE(IsActive, 1),
      s.MainAddressID = MainAddressID, s.MainFax = MainFax, s.MainPhone = MainPhone, s.Notes = Notes,
      s.SageAccountRef = SageAccountRef, s.VATNo = VATNo
    WHERE s.SupplierID = SupplierID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteSupplier(IN SupplierID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.SupplierID = SupplierID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Supplier has Purchase Orders and cannot be deleted';
  END IF;
  DELETE FROM ContactLog WHERE ContactLog.SupplierID = SupplierID;
  DELETE FROM Contact WHERE Contact.SupplierID = SupplierID;
  DELETE FROM SupplierProduct WHERE SupplierProduct.SupplierID = SupplierID;
  DELETE FROM Supplier WHERE Supplier.SupplierID = SupplierID;
END$$

CREATE PROCEDURE usp_GetSupplier_List(IN DBSearchText VARCHAR(200), IN IsActive TINYINT(1), IN SupplierTypeID INT)
BEGIN
  SELECT s.SupplierID, s.SupplierName, s.SupplierTypeID, st.SupplierTypeName, s.IsActive
  FROM Supplier s
  LEFT JOIN SupplierType st ON st.SupplierTypeID = s.SupplierTypeID
  WHERE (COALESCE(IsActive, 0) = 0 OR s.IsActive = 1)
    AND (SupplierTypeID IS NULL OR s.SupplierTypeID = SupplierTypeID)
    AND (COALESCE(DBSearchText, '') = '' OR s.SupplierName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY s.SupplierName;
END$$

CREATE PROCEDURE usp_GetSupplier_SimpleList(IN IsActive TINYINT(1))
BEGIN
  SELECT s.SupplierID, s.SupplierName, s.IsActive
  FROM Supplier s
  WHERE (COALESCE(IsActive, 0) = 0 OR s.IsActive = 1)
  ORDER BY s.SupplierName;
END$$

-- ---------------------------------------------------------------- SupplierProduct (supplier prices)
CREATE PROCEDURE usp_GetSupplierProduct(IN DBSearchText VARCHAR(200), IN IsActive TINYINT(1), IN IsProductActive TINYINT(1), IN ProductID INT, IN ProductTypeID INT, IN SupplierID INT, IN SupplierProductID INT)
BEGIN
  SELECT sp.SupplierProductID, sp.SupplierID, s.SupplierName, sp.ProductID, p.ProductName, p.ProductTypeID, pt.ProductTypeName,
         sp.ProductCode, sp.BatchPrice, sp.BatchSize,
         CASE WHEN sp.BatchSize > 0 THEN sp.BatchPrice / sp.BatchSize END AS ItemPrice,
         sp.IsActive, sp.IsCurrent, p.IsActive AS IsProductActive,
         ufn_LastUpdatedText(sp.LastUpdatedByUID, sp.LastUpdatedDateTime) AS LastUpdatedText,
         CASE WHEN sp.IsActive = 0 THEN 7 WHEN sp.IsCurrent = 1 THEN 1 ELSE 6 END AS TrafficLightID
  FROM SupplierProduct sp
  JOIN Supplier s ON s.SupplierID = sp.SupplierID
  JOIN Product p ON p.ProductID = sp.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE (COALESCE(IsActive, 0) = 0 OR sp.IsActive = 1)
    AND (COALESCE(IsProductActive, 0) = 0 OR p.IsActive = 1)
    AND (ProductID IS NULL OR sp.ProductID = ProductID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (SupplierID IS NULL OR sp.SupplierID = SupplierID)
    AND (SupplierProductID IS NULL OR sp.SupplierProductID = SupplierProductID)
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
         OR sp.ProductCode LIKE CONCAT('%', DBSearchText, '%') OR s.SupplierName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY p.ProductName, s.SupplierName;
END$$

CREATE PROCEDURE usp_SaveSupplierProduct(IN BatchPrice DECIMAL(19,4), IN BatchSize INT, IN IsActive TINYINT(1), IN IsCurrent TINYINT(1), IN ProductCode VARCHAR(100), IN ProductID INT, IN SupplierID INT, INOUT SupplierProductID INT)
BEGIN
  IF SupplierID IS NULL OR ProductID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Supplier and Product are required';
  END IF;
  IF COALESCE(BatchSize, 0) < 1 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Batch Size must be at least 1';
  END IF;
  IF EXISTS (SELECT 1 FROM SupplierProduct sp WHERE sp.SupplierID = SupplierID AND sp.ProductID = ProductID
             AND NOT (sp.SupplierProductID <=> SupplierProductID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Supplier already has a price for this Product';
  END IF;
  IF COALESCE(SupplierProductID, 0) = 0 THEN
    INSERT INTO SupplierProduct (SupplierID, ProductID, ProductCode, BatchPrice, BatchSize, IsActive, IsCurrent, LastUpdatedByUID, LastUpdatedDateTime)
    VALUES (SupplierID, ProductID, ProductCode, BatchPrice, BatchSize, COALESCE(IsActive, 1), COALESCE(IsCurrent, 0), fn_CurrentDBUserID(), NOW());
    SET SupplierProductID = LAST_INSERT_ID();
  ELSE
    UPDATE SupplierProduct sp SET sp.SupplierID = SupplierID, sp.ProductID = ProductID, sp.ProductCode = ProductCode,
      sp.BatchPrice = BatchPrice, sp.BatchSize = BatchSize, sp.IsActive = COALESCE(IsActive, 1),
      sp.IsCurrent = COALESCE(IsCurrent, 0), sp.LastUpdatedByUID = fn_CurrentDBUserID(), sp.LastUpdatedDateTime = NOW()
    WHERE sp.SupplierProductID = SupplierProductID;
  END IF;
  -- One current (preferred) supplier a product.
  IF COALESCE(IsCurrent, 0) = 1 THEN
    UPDATE SupplierProduct sp SET sp.IsCurrent = 0
    WHERE sp.ProductID = ProductID AND sp.SupplierProductID <> SupplierProductID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteSupplierProduct(IN SupplierProductID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.SupplierProductID = SupplierProductID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Supplier Price is used on Purchase Orders and cannot be deleted';
  END IF;
  DELETE FROM SupplierProduct WHERE SupplierProduct.SupplierProductID = SupplierProductID;
END$$

CREATE PROCEDURE usp_GetSupplierProduct_SimpleList(IN IsActive TINYINT(1), IN ProductTypeID INT, IN SupplierID INT)
BEGIN
  SELECT sp.SupplierProductID, sp.SupplierID, p.ProductTypeID, pt.HasProductOption,
         CONCAT_WS(' - ', p.ProductName, sp.ProductCode) AS SupplierProductName,
         ufn_ToBit(sp.IsActive = 1 AND p.IsActive = 1) AS IsActive
  FROM SupplierProduct sp
  JOIN Product p ON p.ProductID = sp.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE (COALESCE(IsActive, 0) = 0 OR (sp.IsActive = 1 AND p.IsActive = 1))
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (SupplierID IS NULL OR sp.SupplierID = SupplierID)
  ORDER BY p.ProductName;
END$$

-- Sets the supplier prices to the batch prices and sizes on a purchase order's lines.
CREATE PROCEDURE usp_ProcessSupplierProduct_BatchPrice(IN PurchaseOrderID INT)
BEGIN
  UPDATE SupplierProduct sp
  JOIN PurchaseOrderLine l ON l.SupplierProductID = sp.SupplierProductID
  SET sp.BatchPrice = l.BatchPrice, sp.BatchSize = l.BatchSize,
      sp.LastUpdatedByUID = fn_CurrentDBUserID(), sp.LastUpdatedDateTime = NOW()
  WHERE l.PurchaseOrderID = PurchaseOrderID;
END$$

-- ---------------------------------------------------------------- statuses and types
CREATE PROCEDURE usp_GetOrderStatus()
BEGIN
  SELECT os.OrderStatusID, os.OrderStatusName FROM OrderStatus os ORDER BY os.SortOrder, os.OrderStatusID;
END$$

CREATE PROCEDURE usp_GetDeliveryStatus()
BEGIN
  SELECT ds.DeliveryStatusID, ds.DeliveryStatusName FROM DeliveryStatus ds ORDER BY ds.DeliveryStatusID;
END$$

-- The credit types a credit line may take: stock-related types only where it is against an order line.
CREATE PROCEDURE usp_GetCreditType_ByPurchaseOrderCreditLine(IN PurchaseOrderCreditLineID INT)
BEGIN
  SELECT ct.CreditTypeID, ct.CreditTypeName, PurchaseOrderCreditLineID AS PurchaseOrderCreditLineID
  FROM CreditType ct
  WHERE PurchaseOrderCreditLineID IS NULL
     OR ct.CreditTypeID IN (1, 5, 6)
     OR EXISTS (SELECT 1 FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
                AND (cl.PurchaseOrderLineID IS NOT NULL OR cl.CreditTypeID = ct.CreditTypeID))
  ORDER BY ct.CreditTypeName;
END$$

-- ---------------------------------------------------------------- PurchaseOrder
-- Flags and texts shared by the purchase order reads.
CREATE PROCEDURE usp_GetPurchaseOrder(IN PurchaseOrderID INT)
BEGIN
  SELECT po.PurchaseOrderID, po.PurchaseOrderNo, ufn_PurchaseOrderNoText(po.PurchaseOrderNo) AS PurchaseOrderNoText,
         po.SupplierID, s.SupplierName, po.PurchaseByUID, u.DisplayName AS PurchaseByUserDisplayName,
         po.OrderStatusID, os.OrderStatusName, po.OrderDateTime, po.DeliveryLocationID, loc.LocationName AS DeliveryLocationName,
         po.ScheduledDeliveryDateTime, po.SentDateTime, po.LastDeliveryDateTime,
         po.GoodsExcVAT, po.DeliveryExcVAT, po.CreditExcVAT, po.TotalExcVAT,
         po.PrivateNotes, po.PublicNotes, po.IsAutoPopulate,
         ufn_ToBit(po.OrderStatusID IN (1, 11)) AS IsDraft,
         ufn_ToBit(po.OrderStatusID NOT IN (1, 8, 11)) AS IsConfirmed,
         ufn_ToBit(po.OrderStatusID = 8) AS IsCancelled,
         ufn_ToBit(po.OrderStatusID = 11) AS IsPending,
         ufn_ToBit(po.OrderStatusID <> 11) AS IsNotPending,
         ufn_ToBit(EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID)) AS HasLineItems,
         ufn_ToInt((SELECT COUNT(*) FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID)) AS PurchaseOrderLineCount,
         ufn_ToInt((SELECT COUNT(*) FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderID = po.PurchaseOrderID)) AS PurchaseOrderCreditLineCount,
         ufn_ToInt((SELECT COUNT(*) FROM StockAllocation sa JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = sa.PurchaseOrderLineID
           WHERE l.PurchaseOrderID = po.PurchaseOrderID)) AS StockAllocationCount,
         (SELECT COALESCE(SUM(l.ItemQty), 0) FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID) AS TotalItemQty,
         (SELECT COALESCE(SUM(l.DeliveryQty), 0) FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID) AS TotalDeliveryItemQty,
         (SELECT COALESCE(SUM(cl.CreditItemQty), 0) FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderID = po.PurchaseOrderID) AS TotalCreditItemQty,
         (SELECT c.EmailAddress FROM Contact c WHERE c.SupplierID = po.SupplierID AND c.IsActive = 1
            AND COALESCE(c.EmailAddress, '') <> '' ORDER BY c.IsPurchaseOrderContact DESC, c.IsKeyContact DESC, c.ContactID LIMIT 1) AS SupplierContactEmail,
         CONCAT_WS('\r\n', s.SupplierName, NULLIF(sa2.Address1, ''), NULLIF(sa2.Address2, ''), NULLIF(sa2.Address3, ''),
                   NULLIF(sa2.Town, ''), NULLIF(sa2.County, ''), NULLIF(sa2.Postcode, '')) AS PurchaseOrderToAddressText,
         CONCAT_WS('\r\n', loc.LocationName, NULLIF(la.Address1, ''), NULLIF(la.Address2, ''), NULLIF(la.Address3, ''),
                   NULLIF(la.Town, ''), NULLIF(la.County, ''), NULLIF(la.Postcode, '')) AS PurchaseOrderDeliveryAddressText,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), ' - ', s.SupplierName, ' (', os.OrderStatusName, ')') AS SubTitleText,
         CASE po.OrderStatusID WHEN 1 THEN 6 WHEN 11 THEN 5 WHEN 4 THEN 4 WHEN 12 THEN 2 WHEN 5 THEN 2
              WHEN 6 THEN 1 WHEN 7 THEN 9 WHEN 10 THEN 1 WHEN 8 THEN 7 ELSE 6 END AS TrafficLightID
  FROM PurchaseOrder po
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN OrderStatus os ON os.OrderStatusID = po.OrderStatusID
  LEFT JOIN DBUser u ON u.DBUserID = po.PurchaseByUID
  LEFT JOIN Location loc ON loc.LocationID = po.DeliveryLocationID
  LEFT JOIN Address la ON la.AddressID = loc.AddressID
  LEFT JOIN Address sa2 ON sa2.AddressID = s.MainAddressID
  WHERE (PurchaseOrderID IS NULL OR po.PurchaseOrderID = PurchaseOrderID)
  ORDER BY po.PurchaseOrderNo DESC;
END$$

CREATE PROCEDURE usp_SavePurchaseOrder(IN DeliveryExcVAT DECIMAL(19,4), IN DeliveryLocationID INT, IN IsAutoPopulate TINYINT(1), IN PrivateNotes TEXT, IN PublicNotes TEXT, IN PurchaseByUID INT, INOUT PurchaseOrderID INT, IN ScheduledDeliveryDateTime DATETIME, IN SupplierID INT)
BEGIN
  DECLARE v_StatusID INT;
  IF SupplierID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Supplier is required';
  END IF;
  IF COALESCE(PurchaseOrderID, 0) = 0 THEN
    INSERT INTO PurchaseOrder (PurchaseOrderNo, SupplierID, PurchaseByUID, OrderStatusID, OrderDateTime, DeliveryLocationID,
                               ScheduledDeliveryDateTime, DeliveryExcVAT, IsAutoPopulate, PrivateNotes, PublicNotes)
    SELECT COALESCE(MAX(x.PurchaseOrderNo), 0) + 1, SupplierID, COALESCE(PurchaseByUID, fn_CurrentDBUserID()), 1, NOW(),
           DeliveryLocationID, ScheduledDeliveryDateTime, COALESCE(DeliveryExcVAT, 0), COALESCE(IsAutoPopulate, 0), PrivateNotes, PublicNotes
    FROM PurchaseOrder x;
    SET PurchaseOrderID = LAST_INSERT_ID();
    -- Auto-populate: a line for each product this supplier is the preferred supplier of, for
    -- what open jobs still need plus the target stock, less the stock and what is on order.
    IF COALESCE(IsAutoPopulate, 0) = 1 THEN
      SET STATEMENT optimizer_switch = 'split_materialized=off' FOR
      INSERT INTO PurchaseOrderLine (PurchaseOrderID, PurchaseOrderLineNo, SupplierProductID, ProductID, ProductOptionID,
                                     BatchPrice, BatchQty, BatchSize, ItemQty, ItemPrice, LinePrice, DeliveryStatusID)
      SELECT PurchaseOrderID, ROW_NUMBER() OVER (ORDER BY p.ProductName, r.ProductOptionID), sp.SupplierProductID, r.ProductID,
             r.ProductOptionID, COALESCE(sp.BatchPrice, 0), CEILING(r.Qty / sp.BatchSize), sp.BatchSize,
             CEILING(r.Qty / sp.BatchSize) * sp.BatchSize, COALESCE(sp.BatchPrice, 0) / sp.BatchSize,
             CEILING(r.Qty / sp.BatchSize) * COALESCE(sp.BatchPrice, 0), 3
      FROM (SELECT n.ProductID, n.ProductOptionID,
                   SUM(n.NeedQty) - ufn_StockQty(n.ProductID, n.ProductOptionID, NULL)
                   - (SELECT COALESCE(SUM(GREATEST(l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty, 0)), 0)
                      FROM PurchaseOrderLine l JOIN PurchaseOrder o ON o.PurchaseOrderID = l.PurchaseOrderID
                      WHERE l.ProductID = n.ProductID AND l.ProductOptionID <=> n.ProductOptionID AND o.OrderStatusID IN (1, 4, 5, 11, 12)) AS Qty
            FROM (SELECT b.ProductID, b.ProductOptionID, GREATEST(b.BOMQty - ufn_JobUsedQty(b.JobID, b.ProductID, b.ProductOptionID), 0) AS NeedQty
                  FROM (SELECT jp.JobID, i.ProductID, i.ProductOptionID, SUM(i.ItemQty) AS BOMQty
                        FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
                        JOIN Job j ON j.JobID = jp.JobID WHERE j.JobStatusID NOT IN (3, 4)
                        GROUP BY jp.JobID, i.ProductID, i.ProductOptionID) b
                  UNION ALL
                  SELECT t.ProductID, NULL, t.TargetQty FROM Product t WHERE t.IsActive = 1 AND t.TargetQty > 0) n
            GROUP BY n.ProductID, n.ProductOptionID) r
      JOIN Product p ON p.ProductID = r.ProductID
      JOIN SupplierProduct sp ON sp.SupplierProductID = (SELECT s2.SupplierProductID FROM SupplierProduct s2 WHERE s2.ProductID = r.ProductID
                                                         AND s2.IsActive = 1 ORDER BY s2.IsCurrent DESC, s2.SupplierProductID DESC LIMIT 1)
      WHERE r.Qty > 0 AND sp.SupplierID = SupplierID AND sp.BatchSize > 0;
    END IF;
  ELSE
    SELECT po.OrderStatusID INTO v_StatusID FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID;
    IF v_StatusID = 8 THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A cancelled Purchase Order cannot be changed';
    END IF;
    IF v_StatusID <> 1 AND EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.SupplierID <> SupplierID) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Supplier can only be changed while the Purchase Order is open';
    END IF;
    UPDATE PurchaseOrder po SET po.SupplierID = SupplierID, po.PurchaseByUID = PurchaseByUID,
      po.DeliveryLocationID = DeliveryLocationID, po.ScheduledDeliveryDateTime = ScheduledDeliveryDateTime,
      po.DeliveryExcVAT = COALESCE(DeliveryExcVAT, 0), po.IsAutoPopulate = COALESCE(IsAutoPopulate, 0),
      po.PrivateNotes = PrivateNotes, po.PublicNotes = PublicNotes
    WHERE po.PurchaseOrderID = PurchaseOrderID;
  END IF;
END$$

CREATE PROCEDURE usp_GetPurchaseOrder_List(IN DeliveryFromDate DATE, IN DeliveryToDate DATE, IN OrderFromDate DATE, IN OrderToDate DATE, IN IsDeliveryCheckin TINYINT(1), IN OrderStatusID INT, IN PurchaseByUID INT, IN PurchaseOrderNo INT, IN SupplierID INT)
BEGIN
  SELECT po.PurchaseOrderID, po.PurchaseOrderNo, ufn_PurchaseOrderNoText(po.PurchaseOrderNo) AS PurchaseOrderNoText,
         po.SupplierID, s.SupplierName, po.PurchaseByUID, u.UserInitials AS PurchaseByUserInitials,
         po.OrderStatusID, os.OrderStatusName, po.OrderDateTime, po.ScheduledDeliveryDateTime,
         loc.LocationName AS DeliveryLocationName, po.TotalExcVAT,
         ufn_ToBit(po.OrderStatusID IN (4, 5, 12)) AS IsDeliveryCheckin,
         CASE po.OrderStatusID WHEN 1 THEN 6 WHEN 11 THEN 5 WHEN 4 THEN 4 WHEN 12 THEN 2 WHEN 5 THEN 2
              WHEN 6 THEN 1 WHEN 7 THEN 9 WHEN 10 THEN 1 WHEN 8 THEN 7 ELSE 6 END AS TrafficLightID
  FROM PurchaseOrder po
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN OrderStatus os ON os.OrderStatusID = po.OrderStatusID
  LEFT JOIN DBUser u ON u.DBUserID = po.PurchaseByUID
  LEFT JOIN Location loc ON loc.LocationID = po.DeliveryLocationID
  WHERE (DeliveryFromDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) >= DeliveryFromDate)
    AND (DeliveryToDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) <= DeliveryToDate)
    AND (OrderFromDate IS NULL OR DATE(po.OrderDateTime) >= OrderFromDate)
    AND (OrderToDate IS NULL OR DATE(po.OrderDateTime) <= OrderToDate)
    AND (COALESCE(IsDeliveryCheckin, 0) = 0 OR po.OrderStatusID IN (4, 5, 12))
    AND (OrderStatusID IS NULL OR po.OrderStatusID = OrderStatusID
         OR (OrderStatusID = -1 AND po.OrderStatusID <> 8)
         OR (OrderStatusID = -2 AND po.OrderStatusID NOT IN (6, 7, 8, 10)))
    AND (PurchaseByUID IS NULL OR po.PurchaseByUID = PurchaseByUID)
    AND (PurchaseOrderNo IS NULL OR po.PurchaseOrderNo = PurchaseOrderNo)
    AND (SupplierID IS NULL OR po.SupplierID = SupplierID)
  ORDER BY po.PurchaseOrderNo DESC;
END$$

-- Who a purchase order is e-mailed to: the supplier's purchase order contacts, and the buyer (copied, reply-to).
CREATE PROCEDURE usp_GetPurchaseOrder_RecipientList(IN PurchaseOrderID INT)
BEGIN
  SELECT r.PurchaseOrderID, r.EmailAddress, r.UserDisplayName, ufn_ToBit(r.IsCC) AS IsCC, ufn_ToBit(r.IsReplyTo) AS IsReplyTo
  FROM (SELECT po.PurchaseOrderID, c.EmailAddress, CONCAT_WS(' ', c.FirstName, c.LastName) AS UserDisplayName, 0 AS IsCC, 0 AS IsReplyTo
        FROM PurchaseOrder po
        JOIN Contact c ON c.SupplierID = po.SupplierID AND c.IsActive = 1 AND c.IsPurchaseOrderContact = 1
        WHERE po.PurchaseOrderID = PurchaseOrderID AND COALESCE(c.EmailAddress, '') <> ''
        UNION ALL
        SELECT po.PurchaseOrderID, u.EmailAddress, u.DisplayName, 1, 1
        FROM PurchaseOrder po
        JOIN DBUser u ON u.DBUserID = po.PurchaseByUID
        WHERE po.PurchaseOrderID = PurchaseOrderID AND COALESCE(u.EmailAddress, '') <> '') r;
END$$

-- Lines' prices and delivery statuses from their quantities.
CREATE PROCEDURE usp_ProcessPurchaseOrderLine_CalcTotals(IN PurchaseOrderID INT)
BEGIN
  UPDATE PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  SET l.ItemQty = l.BatchQty * l.BatchSize,
      l.ItemPrice = CASE WHEN l.BatchSize > 0 THEN l.BatchPrice / l.BatchSize ELSE 0 END,
      l.LinePrice = l.BatchQty * l.BatchPrice,
      l.DeliveryStatusID = CASE
        WHEN po.OrderStatusID IN (1, 11) THEN 3
        WHEN l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty = 0 THEN 1
        WHEN l.DeliveryQty > l.BatchQty * l.BatchSize THEN 5
        WHEN l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty >= l.BatchQty * l.BatchSize THEN 2
        ELSE 4 END
  WHERE l.PurchaseOrderID = PurchaseOrderID;
END$$

-- Order totals, and the status that follows from the lines' deliveries.
CREATE PROCEDURE usp_ProcessPurchaseOrder_CalcTotals(IN PurchaseOrderID INT)
BEGIN
  DECLARE v_Lines INT; DECLARE v_Undelivered INT; DECLARE v_Delivered INT; DECLARE v_Over INT;
  UPDATE PurchaseOrder po SET
    po.GoodsExcVAT = (SELECT COALESCE(SUM(l.LinePrice), 0) FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID),
    po.CreditExcVAT = (SELECT COALESCE(SUM(cl.CreditLinePrice), 0) FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderID = po.PurchaseOrderID),
    po.LastDeliveryDateTime = (SELECT MAX(l.LastDeliveryDateTime) FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = po.PurchaseOrderID)
  WHERE po.PurchaseOrderID = PurchaseOrderID;
  UPDATE PurchaseOrder po SET po.TotalExcVAT = po.GoodsExcVAT + po.DeliveryExcVAT - po.CreditExcVAT
  WHERE po.PurchaseOrderID = PurchaseOrderID;

  SELECT COUNT(*), SUM(l.DeliveryStatusID = 1), SUM(l.DeliveryStatusID = 2), SUM(l.DeliveryStatusID = 5)
  INTO v_Lines, v_Undelivered, v_Delivered, v_Over
  FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID;

  UPDATE PurchaseOrder po SET po.OrderStatusID = CASE
      WHEN v_Lines = 0 OR v_Undelivered = v_Lines THEN
           CASE WHEN po.OrderStatusID IN (5, 6, 7) THEN CASE WHEN po.SentDateTime IS NULL THEN 4 ELSE 12 END ELSE po.OrderStatusID END
      WHEN v_Over > 0 AND v_Delivered + v_Over = v_Lines THEN 7
      WHEN v_Delivered + v_Over = v_Lines THEN 6
      ELSE 5 END
  WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID IN (4, 5, 6, 7, 12);
END$$

CREATE PROCEDURE usp_ProcessPurchaseOrder_Confirm(IN PurchaseOrderID INT)
BEGIN
  DECLARE v_StatusID INT;
  SELECT po.OrderStatusID INTO v_StatusID FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID;
  IF v_StatusID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Purchase Order was not found';
  END IF;
  IF v_StatusID NOT IN (1, 11) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only an open or pending Purchase Order can be confirmed';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Purchase Order must have lines before it is confirmed';
  END IF;
  -- A quotation request sent while pending is not the order's sending.
  UPDATE PurchaseOrder po SET po.OrderStatusID = 4, po.ConfirmedDateTime = NOW(), po.OrderDateTime = NOW(), po.SentDateTime = NULL
  WHERE po.PurchaseOrderID = PurchaseOrderID;
END$$

CREATE PROCEDURE usp_ProcessPurchaseOrder_Sent(IN PurchaseOrderID INT)
BEGIN
  DECLARE v_StatusID INT;
  SELECT po.OrderStatusID INTO v_StatusID FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID;
  -- A pending order goes out as a request for quotation; its status stays pending.
  IF v_StatusID IS NULL OR v_StatusID IN (1, 8) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only a pending or confirmed Purchase Order can be sent';
  END IF;
  UPDATE PurchaseOrder po SET po.SentDateTime = NOW(),
    po.OrderStatusID = CASE WHEN po.OrderStatusID = 4 THEN 12 ELSE po.OrderStatusID END
  WHERE po.PurchaseOrderID = PurchaseOrderID;
END$$

CREATE PROCEDURE usp_ProcessPurchaseOrder_Pending(IN PurchaseOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID = 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only an open Purchase Order can be made pending';
  END IF;
  UPDATE PurchaseOrder po SET po.OrderStatusID = 11 WHERE po.PurchaseOrderID = PurchaseOrderID;
END$$

-- Reopens a pending, confirmed or sent order that has had no delivery.
CREATE PROCEDURE usp_ProcessPurchaseOrder_ReOpen(IN PurchaseOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID IN (4, 11, 12)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Only a pending, confirmed or sent Purchase Order can be reopened';
  END IF;
  IF EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID AND l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty <> 0) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Purchase Order has deliveries and cannot be reopened';
  END IF;
  UPDATE PurchaseOrder po SET po.OrderStatusID = 1, po.ConfirmedDateTime = NULL, po.SentDateTime = NULL
  WHERE po.PurchaseOrderID = PurchaseOrderID;
END$$

CREATE PROCEDURE usp_ProcessPurchaseOrder_Cancel(IN PurchaseOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID IN (1, 4, 11, 12)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Purchase Order cannot be cancelled in its current status';
  END IF;
  IF EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID AND l.DeliveryQty <> 0) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Purchase Order has deliveries and cannot be cancelled';
  END IF;
  UPDATE PurchaseOrder po SET po.OrderStatusID = 8 WHERE po.PurchaseOrderID = PurchaseOrderID;
END$$

-- ---------------------------------------------------------------- PurchaseOrderLine
CREATE PROCEDURE usp_GetPurchaseOrderLine(IN PurchaseOrderLineID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID, l.PurchaseOrderLineNo,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         l.SupplierProductID, po.SupplierID, l.ProductID, p.ProductTypeID, l.ProductOptionID,
         l.BatchPrice, l.BatchQty, l.BatchSize, l.ItemQty, l.ItemPrice, l.LinePrice, l.Notes,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo, ' - ', p.ProductName,
                COALESCE(CONCAT(' - ', opt.ProductOptionName), '')) AS OrderLineSummary,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), ' - ', s.SupplierName) AS SubTitleText,
         ufn_ToBit(po.OrderStatusID NOT IN (1, 8, 11)) AS IsConfirmed, ufn_ToBit(po.OrderStatusID = 8) AS IsCancelled,
         ufn_ToBit(po.OrderStatusID = 11) AS IsPending
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN Product p ON p.ProductID = l.ProductID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  WHERE (PurchaseOrderLineID IS NULL OR l.PurchaseOrderLineID = PurchaseOrderLineID)
  ORDER BY l.PurchaseOrderID, l.PurchaseOrderLineNo;
END$$

CREATE PROCEDURE usp_SavePurchaseOrderLine(IN BatchPrice DECIMAL(19,4), IN BatchQty DECIMAL(18,4), IN BatchSize INT, IN Notes TEXT, IN ProductOptionID INT, IN PurchaseOrderID INT, INOUT PurchaseOrderLineID INT, IN SupplierProductID INT)
BEGIN
  DECLARE v_ProductID INT; DECLARE v_SupplierID INT; DECLARE v_HasOption TINYINT;
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID IN (1, 11)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Lines can only be changed while the Purchase Order is open';
  END IF;
  SELECT sp.ProductID, sp.SupplierID,
         pt.HasProductOption AND EXISTS (SELECT 1 FROM ProductOption o WHERE o.ProductID = p.ProductID AND o.IsActive = 1)
  INTO v_ProductID, v_SupplierID, v_HasOption
  FROM SupplierProduct sp JOIN Product p ON p.ProductID = sp.ProductID JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  WHERE sp.SupplierProductID = SupplierProductID;
  IF v_ProductID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product is required';
  END IF;
  IF v_SupplierID <> (SELECT po.SupplierID FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Product is not priced by this Purchase Order''s Supplier';
  END IF;
  IF v_HasOption = 1 AND ProductOptionID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Product Option is required for this Product';
  END IF;
  IF COALESCE(BatchQty, 0) <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Quantity must be greater than zero';
  END IF;
  IF COALESCE(BatchSize, 0) < 1 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Batch Size must be at least 1';
  END IF;
  IF COALESCE(PurchaseOrderLineID, 0) = 0 THEN
    INSERT INTO PurchaseOrderLine (PurchaseOrderID, PurchaseOrderLineNo, SupplierProductID, ProductID, ProductOptionID,
                                   BatchPrice, BatchQty, BatchSize, ItemQty, ItemPrice, LinePrice, Notes, DeliveryStatusID)
    SELECT PurchaseOrderID, COALESCE(MAX(x.PurchaseOrderLineNo), 0) + 1, SupplierProductID, v_ProductID, ProductOptionID,
           COALESCE(BatchPrice, 0), BatchQty, BatchSize, BatchQty * BatchSize, COALESCE(BatchPrice, 0) / BatchSize,
           BatchQty * COALESCE(BatchPrice, 0), Notes, 3
    FROM PurchaseOrderLine x WHERE x.PurchaseOrderID = PurchaseOrderID;
    SET PurchaseOrderLineID = LAST_INSERT_ID();
  ELSE
    UPDATE PurchaseOrderLine l SET l.SupplierProductID = SupplierProductID, l.ProductID = v_ProductID,
      l.ProductOptionID = ProductOptionID, l.BatchPrice = COALESCE(BatchPrice, 0), l.BatchQty = BatchQty, l.BatchSize = BatchSize,
      l.ItemQty = BatchQty * BatchSize, l.ItemPrice = COALESCE(BatchPrice, 0) / BatchSize,
      l.LinePrice = BatchQty * COALESCE(BatchPrice, 0), l.Notes = Notes
    WHERE l.PurchaseOrderLineID = PurchaseOrderLineID;
  END IF;
END$$

CREATE PROCEDURE usp_DeletePurchaseOrderLine(IN PurchaseOrderLineID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrderLine l JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
                 WHERE l.PurchaseOrderLineID = PurchaseOrderLineID AND po.OrderStatusID IN (1, 11)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Lines can only be deleted while the Purchase Order is open';
  END IF;
  IF EXISTS (SELECT 1 FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderLineID = PurchaseOrderLineID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This line has credit requests and cannot be deleted';
  END IF;
  DELETE FROM StockAllocation WHERE StockAllocation.PurchaseOrderLineID = PurchaseOrderLineID;
  DELETE FROM PurchaseOrderLine WHERE PurchaseOrderLine.PurchaseOrderLineID = PurchaseOrderLineID;
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_GridList(IN PurchaseOrderID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         sp.ProductCode, p.ProductName, opt.ProductOptionName, pt.ProductTypeName, LEFT(p.Notes, 100) AS ShortProductNotes,
         l.BatchPrice, l.BatchQty, l.BatchSize, l.ItemQty,
         CAST((l.LinePrice + COALESCE(po.DeliveryExcVAT * l.LinePrice / NULLIF(po.GoodsExcVAT, 0), 0)) / NULLIF(l.ItemQty, 0) AS DECIMAL(19,4)) AS DeliveryItemPrice,
         l.LinePrice, CAST(l.LinePrice + COALESCE(po.DeliveryExcVAT * l.LinePrice / NULLIF(po.GoodsExcVAT, 0), 0) AS DECIMAL(19,4)) AS TotalLinePrice,
         CASE l.DeliveryStatusID WHEN 1 THEN 3 WHEN 2 THEN 1 WHEN 3 THEN 6 WHEN 4 THEN 2 WHEN 5 THEN 9 END AS TrafficLightID
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN SupplierProduct sp ON sp.SupplierProductID = l.SupplierProductID
  JOIN Product p ON p.ProductID = l.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  WHERE (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
  ORDER BY l.PurchaseOrderID, l.PurchaseOrderLineNo;
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_List(IN DeliveryFromDate DATE, IN DeliveryToDate DATE, IN IsDeliveryCheckIn TINYINT(1), IN PurchaseOrderID INT, IN PurchaseOrderNo INT, IN SupplierID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID, po.PurchaseOrderNo, l.PurchaseOrderLineNo,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         po.SupplierID, s.SupplierName, po.OrderDateTime, po.ScheduledDeliveryDateTime,
         sp.ProductCode, p.ProductName, p.Notes AS ProductNotes, opt.ProductOptionName, pt.ProductTypeName,
         l.BatchPrice, l.BatchQty, l.BatchSize, l.ItemQty, l.LinePrice,
         l.DeliveryQty, l.FaultyQty, l.RejectQty, l.NonDeliveryQty,
         GREATEST(l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty, 0) AS OutstandingQty,
         ds.DeliveryStatusName, dsl.StockLocationName AS DeliveryDefaultStockLocationName,
         ufn_ToBit(po.OrderStatusID IN (4, 5, 12) AND l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty < l.ItemQty) AS IsDeliveryCheckIn,
         CASE l.DeliveryStatusID WHEN 1 THEN 3 WHEN 2 THEN 1 WHEN 3 THEN 6 WHEN 4 THEN 2 WHEN 5 THEN 9 END AS TrafficLightID
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN SupplierProduct sp ON sp.SupplierProductID = l.SupplierProductID
  JOIN Product p ON p.ProductID = l.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  JOIN DeliveryStatus ds ON ds.DeliveryStatusID = l.DeliveryStatusID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  LEFT JOIN Location loc ON loc.LocationID = po.DeliveryLocationID
  LEFT JOIN StockLocation dsl ON dsl.StockLocationID = COALESCE(p.DefaultStockLocationID, loc.DefaultStockLocationID)
  WHERE (DeliveryFromDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) >= DeliveryFromDate)
    AND (DeliveryToDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) <= DeliveryToDate)
    AND (COALESCE(IsDeliveryCheckIn, 0) = 0 OR (po.OrderStatusID IN (4, 5, 12) AND l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty < l.ItemQty))
    AND (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
    AND (PurchaseOrderNo IS NULL OR po.PurchaseOrderNo = PurchaseOrderNo)
    AND (SupplierID IS NULL OR po.SupplierID = SupplierID)
  ORDER BY po.PurchaseOrderNo, l.PurchaseOrderLineNo;
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_Search(IN DBSearchText VARCHAR(200), IN PurchaseOrderID INT, IN PurchaseOrderLineID INT, IN SupplierID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID, po.SupplierID, po.OrderDateTime,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo, ' - ', p.ProductName,
                COALESCE(CONCAT(' - ', opt.ProductOptionName), '')) AS OrderLineSummary
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN Product p ON p.ProductID = l.ProductID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  WHERE (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
    AND (PurchaseOrderLineID IS NULL OR l.PurchaseOrderLineID = PurchaseOrderLineID)
    AND (SupplierID IS NULL OR po.SupplierID = SupplierID)
    AND (COALESCE(DBSearchText, '') = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
         OR CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY po.PurchaseOrderNo DESC, l.PurchaseOrderLineNo;
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_Analysis(IN DeliveryFromDate DATE, IN DeliveryToDate DATE, IN OrderFromDate DATE, IN OrderToDate DATE, IN OrderStatusID INT, IN ProductID INT, IN ProductTypeID INT, IN PurchaseOrderNo INT, IN SupplierID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID, po.PurchaseOrderNo,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         po.SupplierID, s.SupplierName, po.OrderStatusID, os.OrderStatusName, po.OrderDateTime, po.ScheduledDeliveryDateTime,
         l.ProductID, p.ProductName, opt.ProductOptionName, p.ProductTypeID, pt.ProductTypeName, p.IsConsumable,
         l.BatchPrice, l.BatchQty, l.BatchSize, l.ItemQty, l.ItemPrice,
         CAST((l.LinePrice + COALESCE(po.DeliveryExcVAT * l.LinePrice / NULLIF(po.GoodsExcVAT, 0), 0)) / NULLIF(l.ItemQty, 0) AS DECIMAL(19,4)) AS DeliveryItemPrice,
         l.LinePrice, CAST(l.LinePrice + COALESCE(po.DeliveryExcVAT * l.LinePrice / NULLIF(po.GoodsExcVAT, 0), 0) AS DECIMAL(19,4)) AS TotalLinePrice,
         CASE po.OrderStatusID WHEN 1 THEN 6 WHEN 11 THEN 5 WHEN 4 THEN 4 WHEN 12 THEN 2 WHEN 5 THEN 2
              WHEN 6 THEN 1 WHEN 7 THEN 9 WHEN 10 THEN 1 WHEN 8 THEN 7 ELSE 6 END AS TrafficLightID
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN OrderStatus os ON os.OrderStatusID = po.OrderStatusID
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN Product p ON p.ProductID = l.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  WHERE (DeliveryFromDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) >= DeliveryFromDate)
    AND (DeliveryToDate IS NULL OR DATE(po.ScheduledDeliveryDateTime) <= DeliveryToDate)
    AND (OrderFromDate IS NULL OR DATE(po.OrderDateTime) >= OrderFromDate)
    AND (OrderToDate IS NULL OR DATE(po.OrderDateTime) <= OrderToDate)
    AND (OrderStatusID IS NULL OR po.OrderStatusID = OrderStatusID
         OR (OrderStatusID = -1 AND po.OrderStatusID <> 8)
         OR (OrderStatusID = -2 AND po.OrderStatusID NOT IN (6, 7, 8, 10)))
    AND (ProductID IS NULL OR l.ProductID = ProductID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (PurchaseOrderNo IS NULL OR po.PurchaseOrderNo = PurchaseOrderNo)
    AND (SupplierID IS NULL OR po.SupplierID = SupplierID)
  ORDER BY po.PurchaseOrderNo DESC, l.PurchaseOrderLineNo;
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_Delivery(IN PurchaseOrderLineID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID, po.PurchaseOrderNo,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         po.SupplierID, s.SupplierName, l.ProductID, p.ProductName, opt.ProductOptionName, l.ItemQty, l.Notes,
         GREATEST(l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty, 0) AS OutstandingQty,
         po.DeliveryLocationID,
         COALESCE(p.DefaultStockLocationID, loc.DefaultStockLocationID) AS DeliveryDefaultStockLocationID
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN Product p ON p.ProductID = l.ProductID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  LEFT JOIN Location loc ON loc.LocationID = po.DeliveryLocationID
  WHERE (PurchaseOrderLineID IS NULL OR l.PurchaseOrderLineID = PurchaseOrderLineID);
END$$

CREATE PROCEDURE usp_GetPurchaseOrderLine_DeliveryList(IN DeliveryStatusID INT, IN PurchaseOrderID INT)
BEGIN
  SELECT l.PurchaseOrderLineID, l.PurchaseOrderID,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         p.ProductName, opt.ProductOptionName, pt.ProductTypeName, l.DeliveryStatusID,
         l.ItemQty, l.DeliveryQty, l.FaultyQty, l.RejectQty, l.NonDeliveryQty,
         (SELECT COALESCE(SUM(cl.CreditItemQty), 0) FROM PurchaseOrderCreditLine cl
          WHERE cl.PurchaseOrderLineID = l.PurchaseOrderLineID AND cl.CreditTypeID = 3) AS ReturnQty,
         GREATEST(l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty, 0) AS OutstandingQty,
         CASE l.DeliveryStatusID WHEN 1 THEN 3 WHEN 2 THEN 1 WHEN 3 THEN 6 WHEN 4 THEN 2 WHEN 5 THEN 9 END AS TrafficLightID
  FROM PurchaseOrderLine l
  JOIN PurchaseOrder po ON po.PurchaseOrderID = l.PurchaseOrderID
  JOIN Product p ON p.ProductID = l.ProductID
  JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  WHERE (DeliveryStatusID IS NULL OR l.DeliveryStatusID = DeliveryStatusID)
    AND (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
  ORDER BY l.PurchaseOrderLineNo;
END$$

-- ---------------------------------------------------------------- PurchaseOrderCreditLine
CREATE PROCEDURE usp_GetPurchaseOrderCreditLine(IN PurchaseOrderCreditLineID INT, IN PurchaseOrderID INT)
BEGIN
  SELECT cl.PurchaseOrderCreditLineID, cl.PurchaseOrderID, cl.PurchaseOrderLineID, cl.CreditTypeID, ct.CreditTypeName,
         cl.ProductID, cl.ProductOptionID, cl.CreditItemQty, cl.CreditItemPrice, cl.CreditLinePrice, cl.Notes,
         LEFT(cl.Notes, 100) AS ShortNotes, po.SupplierID, s.SupplierName, po.OrderDateTime,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), '/', l.PurchaseOrderLineNo, ' - ', p.ProductName,
                COALESCE(CONCAT(' - ', opt.ProductOptionName), '')) AS OrderLineSummary,
         CONCAT_WS(' ', CONCAT(TRIM(TRAILING '.' FROM TRIM(TRAILING '0' FROM cl.CreditItemQty)), ' x'),
                   cp.ProductName, copt.ProductOptionName) AS CreditItemSummaryText,
         CONCAT(ufn_PurchaseOrderNoText(po.PurchaseOrderNo), ' - ', s.SupplierName) AS SubTitleText,
         ufn_ToBit(po.OrderStatusID = 8) AS IsCancelled, ufn_ToBit(po.OrderStatusID = 11) AS IsPending
  FROM PurchaseOrderCreditLine cl
  JOIN PurchaseOrder po ON po.PurchaseOrderID = cl.PurchaseOrderID
  JOIN Supplier s ON s.SupplierID = po.SupplierID
  JOIN CreditType ct ON ct.CreditTypeID = cl.CreditTypeID
  LEFT JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = cl.PurchaseOrderLineID
  LEFT JOIN Product p ON p.ProductID = l.ProductID
  LEFT JOIN ProductOption opt ON opt.ProductOptionID = l.ProductOptionID
  LEFT JOIN Product cp ON cp.ProductID = cl.ProductID
  LEFT JOIN ProductOption copt ON copt.ProductOptionID = cl.ProductOptionID
  WHERE (PurchaseOrderCreditLineID IS NULL OR cl.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID)
    AND (PurchaseOrderID IS NULL OR cl.PurchaseOrderID = PurchaseOrderID)
  ORDER BY cl.PurchaseOrderCreditLineID;
END$$

CREATE PROCEDURE usp_SavePurchaseOrderCreditLine(IN CreditItemPrice DECIMAL(19,4), IN CreditItemQty DECIMAL(18,4), IN CreditLinePrice DECIMAL(19,4), IN CreditTypeID INT, IN Notes TEXT, IN ProductID INT, IN ProductOptionID INT, INOUT PurchaseOrderCreditLineID INT, IN PurchaseOrderID INT, IN PurchaseOrderLineID INT)
BEGIN
  DECLARE v_LinePrice DECIMAL(19,4);
  IF CreditTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Credit Type is required';
  END IF;
  IF EXISTS (SELECT 1 FROM PurchaseOrder po WHERE po.PurchaseOrderID = PurchaseOrderID AND po.OrderStatusID = 8) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A cancelled Purchase Order cannot take credit requests';
  END IF;
  IF PurchaseOrderLineID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM PurchaseOrderLine l
        WHERE l.PurchaseOrderLineID = PurchaseOrderLineID AND l.PurchaseOrderID = PurchaseOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The order line is not on this Purchase Order';
  END IF;
  SET v_LinePrice = COALESCE(CreditLinePrice, CreditItemQty * CreditItemPrice, 0);
  IF COALESCE(PurchaseOrderCreditLineID, 0) = 0 THEN
    INSERT INTO PurchaseOrderCreditLine (PurchaseOrderID, PurchaseOrderLineID, CreditTypeID, ProductID, ProductOptionID,
                                         CreditItemQty, CreditItemPrice, CreditLinePrice, Notes)
    VALUES (PurchaseOrderID, PurchaseOrderLineID, CreditTypeID, ProductID, ProductOptionID,
            CreditItemQty, CreditItemPrice, v_LinePrice, Notes);
    SET PurchaseOrderCreditLineID = LAST_INSERT_ID();
  ELSE
    UPDATE PurchaseOrderCreditLine cl SET cl.PurchaseOrderLineID = PurchaseOrderLineID, cl.CreditTypeID = CreditTypeID,
      cl.ProductID = ProductID, cl.ProductOptionID = ProductOptionID, cl.CreditItemQty = CreditItemQty,
      cl.CreditItemPrice = CreditItemPrice, cl.CreditLinePrice = v_LinePrice, cl.Notes = Notes
    WHERE cl.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID;
  END IF;
END$$

CREATE PROCEDURE usp_DeletePurchaseOrderCreditLine(IN PurchaseOrderCreditLineID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Movement m WHERE m.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This credit request has stock returned against it and cannot be deleted';
  END IF;
  DELETE FROM PurchaseOrderCreditLine WHERE PurchaseOrderCreditLine.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID;
END$$

DELIMITER ;
