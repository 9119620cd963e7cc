-- Stock-lookups domain procedures.
-- Stock on hand = the sum of the current movements (IsCurrent = 1) of a product / option / stock
-- location. A confirmed stocktake adds a Stocktake Count movement (the counted quantity) that
-- makes the earlier movements not current, and a Stocktake Correction movement (the difference,
-- never current) for the record. CurrentStock holds the sums (PopulateCurrentStock).
-- StockAllocation reserves stock for jobs: a job's allocated quantity of a product is the sum of
-- its rows; rows from a delivery carry the purchase order line.
DELIMITER //

-- The supplier code of a product (its current supplier's code).
CREATE FUNCTION fn_StockProductCode(ProductID INT) RETURNS VARCHAR(100) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT sp.ProductCode FROM SupplierProduct sp WHERE sp.ProductID = ProductID
        ORDER BY sp.IsCurrent DESC, sp.IsActive DESC, sp.SupplierProductID DESC LIMIT 1)//

-- Cost of one item: the current supplier's batch price over its batch size.
CREATE FUNCTION fn_StockItemCostPrice(ProductID INT) RETURNS DECIMAL(19,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT sp.BatchPrice / GREATEST(sp.BatchSize, 1) FROM SupplierProduct sp WHERE sp.ProductID = ProductID
        ORDER BY sp.IsCurrent DESC, sp.IsActive DESC, sp.SupplierProductID DESC LIMIT 1)//

CREATE FUNCTION fn_StockCurrentStockID(ProductID INT, ProductOptionID INT, StockLocationID INT) RETURNS INT NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT c.CurrentStockID FROM CurrentStock c
        WHERE c.ProductID = ProductID AND c.ProductOptionID <=> ProductOptionID AND c.StockLocationID = StockLocationID LIMIT 1)//

CREATE FUNCTION fn_StockQty(ProductID INT, ProductOptionID INT, StockLocationID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(m.ItemQty), 0) FROM Movement m
        WHERE m.ProductID = ProductID AND m.ProductOptionID <=> ProductOptionID AND m.StockLocationID = StockLocationID AND m.IsCurrent = 1)//

-- Stock of a product / option over every stock location.
CREATE FUNCTION fn_StockTotalQty(ProductID INT, ProductOptionID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(m.ItemQty), 0) FROM Movement m
        WHERE m.ProductID = ProductID AND m.ProductOptionID <=> ProductOptionID AND m.IsCurrent = 1)//

CREATE FUNCTION fn_StockAllocatedQty(ProductID INT, ProductOptionID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(a.ItemQty), 0) FROM StockAllocation a
        WHERE a.ProductID = ProductID AND a.ProductOptionID <=> ProductOptionID)//

-- A job's bill of materials quantity of a product / option.
CREATE FUNCTION fn_StockJobBOMQty(JobID INT, ProductID INT, ProductOptionID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(i.ItemQty), 0) FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
        WHERE jp.JobID = JobID AND i.ProductID = ProductID AND i.ProductOptionID <=> ProductOptionID)//

-- What a job has used of a product / option: picked to production on confirmed pick lists, net
-- of what was returned to stock.
CREATE FUNCTION fn_StockJobUsedQty(JobID INT, ProductID INT, ProductOptionID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT COALESCE(SUM(IF(pl.ProductionListTypeID = 2, -1, 1) * COALESCE(pli.ActualItemQty, 0)), 0)
        FROM ProductionListItem pli JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
        WHERE pl.JobID = JobID AND pl.ProductionListStatusID = 2 AND pli.ProductID = ProductID AND pli.ProductOptionID <=> ProductOptionID)//

-- What a job still needs: its bill of materials less what it has used.
CREATE FUNCTION fn_StockJobNeedQty(JobID INT, ProductID INT, ProductOptionID INT) RETURNS DECIMAL(18,4) NOT DETERMINISTIC READS SQL DATA
RETURN GREATEST(0, fn_StockJobBOMQty(JobID, ProductID, ProductOptionID) - fn_StockJobUsedQty(JobID, ProductID, ProductOptionID))//

-- Lookup lists --------------------------------------------------------------------------------

CREATE PROCEDURE usp_GetTitle(IN IsActive TINYINT(1))
BEGIN
  SELECT t.TitleID, t.TitleName, t.IsActive FROM Title t WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.TitleName;
END//

CREATE PROCEDURE usp_SaveTitle(IN IsActive TINYINT(1), INOUT TitleID INT, IN TitleName VARCHAR(50))
BEGIN
  IF TitleName IS NULL OR TRIM(TitleName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Title Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM Title t WHERE t.TitleName = TRIM(TitleName) AND t.TitleID <> COALESCE(TitleID, 0)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Title with this name already exists';
  END IF;
  IF COALESCE(TitleID, 0) = 0 THEN
    INSERT INTO Title (TitleName, IsActive) VALUES (TRIM(TitleName), COALESCE(IsActive, 0));
    SET TitleID = LAST_INSERT_ID();
  ELSE
    UPDATE Title t SET t.TitleName = TRIM(TitleName), t.IsActive = COALESCE(IsActive, 0) WHERE t.TitleID = TitleID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteTitle(IN TitleID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Contact c WHERE c.TitleID = TitleID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Title is used by one or more Contacts and cannot be deleted';
  END IF;
  DELETE FROM Title WHERE Title.TitleID = TitleID;
END//

CREATE PROCEDURE usp_GetClientType(IN IsActive TINYINT(1))
BEGIN
  SELECT t.ClientTypeID, t.ClientTypeName, t.IsActive FROM ClientType t
  WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.ClientTypeName;
END//

CREATE PROCEDURE usp_SaveClientType(INOUT ClientTypeID INT, IN ClientTypeName VARCHAR(100), IN IsActive TINYINT(1))
BEGIN
  IF ClientTypeName IS NULL OR TRIM(ClientTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Client Type Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM ClientType t WHERE t.ClientTypeName = TRIM(ClientTypeName) AND t.ClientTypeID <> COALESCE(ClientTypeID, 0)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Client Type with this name already exists';
  END IF;
  IF COALESCE(ClientTypeID, 0) = 0 THEN
    INSERT INTO ClientType (ClientTypeName, IsActive) VALUES (TRIM(ClientTypeName), COALESCE(IsActive, 0));
    SET ClientTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE ClientType t SET t.ClientTypeName = TRIM(ClientTypeName), t.IsActive = COALESCE(IsActive, 0) WHERE t.ClientTypeID = ClientTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteClientType(IN ClientTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Client c WHERE c.ClientTypeID = ClientTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Client Type is used by one or more Clients and cannot be deleted';
  END IF;
  DELETE FROM ClientType WHERE ClientType.ClientTypeID = ClientTypeID;
END//

CREATE PROCEDURE usp_GetVATType(IN IsActive TINYINT(1))
BEGIN
  SELECT t.VATTypeID, t.VATTypeName, t.IsActive, t.SortOrder FROM VATType t
  WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.SortOrder, t.VATTypeName;
END//

CREATE PROCEDURE usp_SaveVATType(IN IsActive TINYINT(1), IN SortOrder INT, INOUT VATTypeID INT, IN VATTypeName VARCHAR(50))
BEGIN
  IF VATTypeName IS NULL OR TRIM(VATTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The VAT Type Name is required';
  END IF;
  IF COALESCE(VATTypeID, 0) = 0 THEN
    -- A new row without a sort order goes last.
    SET SortOrder = COALESCE(SortOrder, (SELECT COALESCE(MAX(x.SortOrder), 0) + 1 FROM VATType x));
    INSERT INTO VATType (VATTypeName, IsActive, SortOrder) VALUES (TRIM(VATTypeName), COALESCE(IsActive, 0), SortOrder);
    SET VATTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE VATType t SET t.VATTypeName = TRIM(VATTypeName), t.IsActive = COALESCE(IsActive, 0), t.SortOrder = COALESCE(SortOrder, t.SortOrder)
    WHERE t.VATTypeID = VATTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteVATType(IN VATTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM VATRate r WHERE r.VATTypeID = VATTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This VAT Type has VAT Rates and cannot be deleted';
  END IF;
  DELETE FROM VATType WHERE VATType.VATTypeID = VATTypeID;
END//

CREATE PROCEDURE usp_GetVATRate()
BEGIN
  SELECT r.VATRateID, r.VATTypeID, r.VATRate, r.DateFrom, r.DateTo FROM VATRate r ORDER BY r.VATTypeID, r.DateFrom;
END//

CREATE PROCEDURE usp_SaveVATRate(IN DateFrom DATE, IN DateTo DATE, IN VATRate DECIMAL(9,4), INOUT VATRateID INT, IN VATTypeID INT)
BEGIN
  IF VATTypeID IS NULL OR DateFrom IS NULL OR VATRate IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The VAT Type, VAT Rate and Date From are required';
  END IF;
  IF VATRate < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The VAT Rate cannot be negative';
  END IF;
  IF DateTo < DateFrom THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Date To cannot be before Date From';
  END IF;
  IF EXISTS (SELECT 1 FROM VATRate r WHERE r.VATTypeID = VATTypeID AND r.VATRateID <> COALESCE(VATRateID, 0)
             AND r.DateFrom <= COALESCE(DateTo, '9999-12-31') AND COALESCE(r.DateTo, '9999-12-31') >= DateFrom) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The dates overlap another VAT Rate of this VAT Type';
  END IF;
  IF COALESCE(VATRateID, 0) = 0 THEN
    INSERT INTO VATRate (VATTypeID, VATRate, DateFrom, DateTo) VALUES (VATTypeID, VATRate, DateFrom, DateTo);
    SET VATRateID = LAST_INSERT_ID();
  ELSE
    UPDATE VATRate r SET r.VATTypeID = VATTypeID, r.VATRate = VATRate, r.DateFrom = DateFrom, r.DateTo = DateTo WHERE r.VATRateID = VATRateID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteVATRate(IN VATRateID INT)
BEGIN
  DELETE FROM VATRate WHERE VATRate.VATRateID = VATRateID;
END//

CREATE PROCEDURE usp_GetBuildType(IN IsActive TINYINT(1))
BEGIN
  SELECT t.BuildTypeID, t.BuildTypeName, t.IsActive FROM BuildType t WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.BuildTypeName;
END//

CREATE PROCEDURE usp_SaveBuildType(INOUT BuildTypeID INT, IN BuildTypeName VARCHAR(100), IN IsActive TINYINT(1))
BEGIN
  IF BuildTypeName IS NULL OR TRIM(BuildTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Build Type Name is required';
  END IF;
  IF COALESCE(BuildTypeID, 0) = 0 THEN
    INSERT INTO BuildType (BuildTypeName, IsActive) VALUES (TRIM(BuildTypeName), COALESCE(IsActive, 0));
    SET BuildTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE BuildType t SET t.BuildTypeName = TRIM(BuildTypeName), t.IsActive = COALESCE(IsActive, 0) WHERE t.BuildTypeID = BuildTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteBuildType(IN BuildTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.BuildTypeID = BuildTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Build Type is used by one or more Jobs and cannot be deleted';
  END IF;
  DELETE FROM BuildType WHERE BuildType.BuildTypeID = BuildTypeID;
END//

CREATE PROCEDURE usp_GetCabType(IN IsActive TINYINT(1))
BEGIN
  SELECT t.CabTypeID, t.CabTypeName, t.IsActive FROM CabType t WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.CabTypeName;
END//

CREATE PROCEDURE usp_SaveCabType(INOUT CabTypeID INT, IN CabTypeName VARCHAR(100), IN IsActive TINYINT(1))
BEGIN
  IF CabTypeName IS NULL OR TRIM(CabTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Cab Type Name is required';
  END IF;
  IF COALESCE(CabTypeID, 0) = 0 THEN
    INSERT INTO CabType (CabTypeName, IsActive) VALUES (TRIM(CabTypeName), COALESCE(IsActive, 0));
    SET CabTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE CabType t SET t.CabTypeName = TRIM(CabTypeName), t.IsActive = COALESCE(IsActive, 0) WHERE t.CabTypeID = CabTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteCabType(IN CabTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.CabTypeID = CabTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Cab Type is used by one or more Jobs and cannot be deleted';
  END IF;
  DELETE FROM CabType WHERE CabType.CabTypeID = CabTypeID;
END//

CREATE PROCEDURE usp_GetDimensionType()
BEGIN
  SELECT t.DimensionTypeID, t.DimensionTypeName FROM DimensionType t ORDER BY t.DimensionTypeName;
END//

CREATE PROCEDURE usp_SaveDimensionType(INOUT DimensionTypeID INT, IN DimensionTypeName VARCHAR(100))
BEGIN
  IF DimensionTypeName IS NULL OR TRIM(DimensionTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Dimension Type Name is required';
  END IF;
  IF COALESCE(DimensionTypeID, 0) = 0 THEN
    INSERT INTO DimensionType (DimensionTypeName) VALUES (TRIM(DimensionTypeName));
    SET DimensionTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE DimensionType t SET t.DimensionTypeName = TRIM(DimensionTypeName) WHERE t.DimensionTypeID = DimensionTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteDimensionType(IN DimensionTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE DimensionTypeID IN (j.HeightDimensionTypeID, j.LengthDimensionTypeID, j.WidthDimensionTypeID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Dimension Type is used by one or more Jobs and cannot be deleted';
  END IF;
  DELETE FROM DimensionType WHERE DimensionType.DimensionTypeID = DimensionTypeID;
END//

CREATE PROCEDURE usp_GetItemType(IN IsActive TINYINT(1))
BEGIN
  SELECT t.ItemTypeID, t.ItemTypeName, t.IsActive, t.SortOrder FROM ItemType t
  WHERE (COALESCE(IsActive, 0) = 0 OR t.IsActive = 1) ORDER BY t.SortOrder, t.ItemTypeName;
END//

CREATE PROCEDURE usp_SaveItemType(IN IsActive TINYINT(1), INOUT ItemTypeID INT, IN ItemTypeName VARCHAR(100), IN SortOrder INT)
BEGIN
  IF ItemTypeName IS NULL OR TRIM(ItemTypeName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Item Type Name is required';
  END IF;
  IF COALESCE(ItemTypeID, 0) = 0 THEN
    -- A new row without a sort order goes last.
    SET SortOrder = COALESCE(SortOrder, (SELECT COALESCE(MAX(x.SortOrder), 0) + 1 FROM ItemType x));
    INSERT INTO ItemType (ItemTypeName, IsActive, SortOrder) VALUES (TRIM(ItemTypeName), COALESCE(IsActive, 0), SortOrder);
    SET ItemTypeID = LAST_INSERT_ID();
  ELSE
    UPDATE ItemType t SET t.ItemTypeName = TRIM(ItemTypeName), t.IsActive = COALESCE(IsActive, 0), t.SortOrder = COALESCE(SortOrder, t.SortOrder)
    WHERE t.ItemTypeID = ItemTypeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteItemType(IN ItemTypeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Timesheet t WHERE t.ItemTypeID = ItemTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Item Type is used by one or more Timesheets and cannot be deleted';
  END IF;
  DELETE FROM ItemType WHERE ItemType.ItemTypeID = ItemTypeID;
END//

CREATE PROCEDURE usp_GetVehicleModel(IN IsActive TINYINT(1), IN ManufacturerID INT)
BEGIN
  SELECT v.VehicleModelID, v.VehicleModelName, v.ManufacturerID, v.IsActive FROM VehicleModel v
  WHERE (COALESCE(IsActive, 0) = 0 OR v.IsActive = 1) AND (ManufacturerID IS NULL OR v.ManufacturerID = ManufacturerID)
  ORDER BY v.VehicleModelName;
END//

CREATE PROCEDURE usp_SaveVehicleModel(IN IsActive TINYINT(1), IN ManufacturerID INT, INOUT VehicleModelID INT, IN VehicleModelName VARCHAR(100))
BEGIN
  IF VehicleModelName IS NULL OR TRIM(VehicleModelName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Vehicle Model Name is required';
  END IF;
  IF COALESCE(VehicleModelID, 0) = 0 THEN
    INSERT INTO VehicleModel (VehicleModelName, ManufacturerID, IsActive) VALUES (TRIM(VehicleModelName), ManufacturerID, COALESCE(IsActive, 0));
    SET VehicleModelID = LAST_INSERT_ID();
  ELSE
    UPDATE VehicleModel v SET v.VehicleModelName = TRIM(VehicleModelName), v.ManufacturerID = ManufacturerID, v.IsActive = COALESCE(IsActive, 0)
    WHERE v.VehicleModelID = VehicleModelID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteVehicleModel(IN VehicleModelID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.VehicleModelID = VehicleModelID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Vehicle Model is used by one or more Jobs and cannot be deleted';
  END IF;
  DELETE FROM VehicleModel WHERE VehicleModel.VehicleModelID = VehicleModelID;
END//

CREATE PROCEDURE usp_GetMovementType()
BEGIN
  SELECT t.MovementTypeID, t.MovementTypeName FROM MovementType t ORDER BY t.MovementTypeName;
END//

CREATE PROCEDURE usp_GetStocktakeType()
BEGIN
  SELECT t.StocktakeTypeID, t.StocktakeTypeName FROM StocktakeType t ORDER BY t.StocktakeTypeID;
END//

-- Depots and stock locations ----------------------------------------------------------------

CREATE PROCEDURE usp_GetLocation(IN LocationID INT)
BEGIN
  SELECT l.LocationID, l.LocationName, l.AddressID, a.Address1, a.Address2, a.Address3, a.Town, a.County, a.Postcode,
         CONCAT('https://www.google.com/maps/search/', REPLACE(a.Postcode, ' ', '+')) AS PostcodeURL,
         l.DefaultStockLocationID, l.IsActive, l.Notes, l.PhoneNo
  FROM Location l LEFT JOIN Address a ON a.AddressID = l.AddressID
  WHERE (LocationID IS NULL OR l.LocationID = LocationID)
  ORDER BY l.LocationName;
END//

CREATE PROCEDURE usp_GetLocation_List(IN IsActive TINYINT(1))
BEGIN
  SELECT l.LocationID, l.LocationName, l.IsActive, l.PhoneNo, s.StockLocationName AS DefaultStockLocationName,
         CONCAT_WS(', ', NULLIF(a.Address1, ''), NULLIF(a.Town, ''), NULLIF(a.Postcode, '')) AS ShortAddress
  FROM Location l
  LEFT JOIN Address a ON a.AddressID = l.AddressID
  LEFT JOIN StockLocation s ON s.StockLocationID = l.DefaultStockLocationID
  WHERE (COALESCE(IsActive, 0) = 0 OR l.IsActive = 1)
  ORDER BY l.LocationName;
END//

CREATE PROCEDURE usp_GetLocation_SimpleList(IN IsActive TINYINT(1))
BEGIN
  SELECT l.LocationID, l.LocationName, l.IsActive FROM Location l
  WHERE (COALESCE(IsActive, 0) = 0 OR l.IsActive = 1) ORDER BY l.LocationName;
END//

CREATE PROCEDURE usp_SaveLocation(IN AddressID INT, IN DefaultStockLocationID INT, IN IsActive TINYINT(1), INOUT LocationID INT,
  IN LocationName VARCHAR(100), IN Notes TEXT, IN PhoneNo VARCHAR(50))
BEGIN
  IF LocationName IS NULL OR TRIM(LocationName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Depot Name is required';
  END IF;
  IF DefaultStockLocationID IS NOT NULL AND COALESCE(LocationID, 0) <> 0
     AND NOT EXISTS (SELECT 1 FROM StockLocation s WHERE s.StockLocationID = DefaultStockLocationID AND s.LocationID = LocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The default Stock Location must belong to this Depot';
  END IF;
  IF COALESCE(LocationID, 0) = 0 THEN
    INSERT INTO Location (LocationName, AddressID, IsActive, Notes, PhoneNo) VALUES (TRIM(LocationName), AddressID, COALESCE(IsActive, 0), Notes, PhoneNo);
    SET LocationID = LAST_INSERT_ID();
    INSERT INTO StockLocation (LocationID, StockLocationName, IsActive) VALUES (LocationID, 'Main Stores', 1);
    UPDATE Location l SET l.DefaultStockLocationID = LAST_INSERT_ID() WHERE l.LocationID = LocationID;
  ELSE
    UPDATE Location l SET l.LocationName = TRIM(LocationName), l.AddressID = AddressID,
           l.DefaultStockLocationID = COALESCE(DefaultStockLocationID, l.DefaultStockLocationID),
           l.IsActive = COALESCE(IsActive, 0), l.Notes = Notes, l.PhoneNo = PhoneNo
    WHERE l.LocationID = LocationID;
  END IF;
END//

CREATE PROCEDURE usp_GetStockLocation(IN IsActive TINYINT(1), IN LocationID INT)
BEGIN
  SELECT s.StockLocationID, s.LocationID, s.StockLocationName, s.IsActive FROM StockLocation s
  WHERE (COALESCE(IsActive, 0) = 0 OR s.IsActive = 1) AND (LocationID IS NULL OR s.LocationID = LocationID)
  ORDER BY s.StockLocationName;
END//

-- New stock locations go to the first depot (the grid of stock locations adds them there).
CREATE PROCEDURE usp_SaveStockLocation(IN IsActive TINYINT(1), INOUT StockLocationID INT, IN StockLocationName VARCHAR(100))
BEGIN
  DECLARE vLocation INT;
  IF StockLocationName IS NULL OR TRIM(StockLocationName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stock Location Name is required';
  END IF;
  IF COALESCE(StockLocationID, 0) = 0 THEN
    SET vLocation = (SELECT MIN(l.LocationID) FROM Location l);
    IF vLocation IS NULL THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Depot is required before Stock Locations can be added';
    END IF;
    IF EXISTS (SELECT 1 FROM StockLocation s WHERE s.LocationID = vLocation AND s.StockLocationName = TRIM(StockLocationName)) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A Stock Location with this name already exists at this Depot';
    END IF;
    INSERT INTO StockLocation (LocationID, StockLocationName, IsActive) VALUES (vLocation, TRIM(StockLocationName), COALESCE(IsActive, 0));
    SET StockLocationID = LAST_INSERT_ID();
  ELSE
    IF COALESCE(IsActive, 0) = 0 AND EXISTS (SELECT 1 FROM CurrentStock c WHERE c.StockLocationID = StockLocationID AND c.StockQty <> 0) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stock Location holds stock and cannot be made inactive';
    END IF;
    UPDATE StockLocation s SET s.StockLocationName = TRIM(StockLocationName), s.IsActive = COALESCE(IsActive, 0)
    WHERE s.StockLocationID = StockLocationID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteStockLocation(IN StockLocationID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Movement m WHERE m.StockLocationID = StockLocationID)
     OR EXISTS (SELECT 1 FROM StocktakeItem i WHERE i.StockLocationID = StockLocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stock Location has stock movements and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM Location l WHERE l.DefaultStockLocationID = StockLocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stock Location is the default of a Depot and cannot be deleted';
  END IF;
  DELETE FROM CurrentStock WHERE CurrentStock.StockLocationID = StockLocationID;
  DELETE FROM StockLocation WHERE StockLocation.StockLocationID = StockLocationID;
END//

-- Movements and current stock ---------------------------------------------------------------

CREATE PROCEDURE usp_GetMovement(IN DateFrom DATE, IN DateTo DATE, IN IsCurrent TINYINT(1), IN LocationID INT, IN MovementTypeID INT,
  IN ProductID INT, IN ProductionListNo INT, IN ProductTypeID INT, IN PurchaseOrderNo INT, IN StockLocationID INT,
  IN StocktakeID INT, IN StocktakeNo INT)
BEGIN
  SELECT m.MovementID, m.MovementDateTime, m.MovementTypeID, t.MovementTypeName, m.ItemQty, m.IsCurrent, m.Notes,
         m.ProductID, fn_StockProductCode(m.ProductID) AS ProductCode, p.ProductName, po.ProductOptionName,
         p.ProductTypeID, pt.ProductTypeName, m.StockLocationID, s.StockLocationName, s.LocationID, l.LocationName,
         pl.ProductionListNo, o.PurchaseOrderNo, CONCAT(ufn_PurchaseOrderNoText(o.PurchaseOrderNo), '/', pol.PurchaseOrderLineNo) AS PurchaseOrderLineNoText,
         m.StockTakeID AS StocktakeID, st.StockTakeNo AS StocktakeNo, u.DisplayName AS AddedByUserDisplayName
  FROM Movement m
  JOIN MovementType t ON t.MovementTypeID = m.MovementTypeID
  JOIN StockLocation s ON s.StockLocationID = m.StockLocationID
  JOIN Location l ON l.LocationID = s.LocationID
  LEFT JOIN Product p ON p.ProductID = m.ProductID
  LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = m.ProductOptionID
  LEFT JOIN PurchaseOrderLine pol ON pol.PurchaseOrderLineID = COALESCE(m.PurchaseOrderLineID,
            (SELECT cl.PurchaseOrderLineID FROM PurchaseOrderCreditLine cl WHERE cl.PurchaseOrderCreditLineID = m.PurchaseOrderCreditLineID))
  LEFT JOIN PurchaseOrder o ON o.PurchaseOrderID = pol.PurchaseOrderID
  LEFT JOIN ProductionListItem pli ON pli.ProductionListItemID = m.ProductionListItemID
  LEFT JOIN ProductionList pl ON pl.ProductionListID = pli.ProductionListID
  LEFT JOIN StockTake st ON st.StockTakeID = m.StockTakeID
  LEFT JOIN DBUser u ON u.DBUserID = m.AddedByUID
  WHERE (DateFrom IS NULL OR m.MovementDateTime >= DateFrom)
    AND (DateTo IS NULL OR m.MovementDateTime < DateTo + INTERVAL 1 DAY)
    AND (COALESCE(IsCurrent, 0) = 0 OR m.IsCurrent = 1)
    AND (LocationID IS NULL OR s.LocationID = LocationID)
    AND (MovementTypeID IS NULL OR m.MovementTypeID = MovementTypeID)
    AND (ProductID IS NULL OR m.ProductID = ProductID)
    AND (ProductionListNo IS NULL OR pl.ProductionListNo = ProductionListNo)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (PurchaseOrderNo IS NULL OR o.PurchaseOrderNo = PurchaseOrderNo)
    AND (StockLocationID IS NULL OR m.StockLocationID = StockLocationID)
    AND (StocktakeID IS NULL OR m.StockTakeID = StocktakeID)
    AND (StocktakeNo IS NULL OR st.StockTakeNo = StocktakeNo)
  ORDER BY m.MovementDateTime DESC, m.MovementID DESC;
END//

-- Makes each movement current unless a later stocktake count of the same product / option /
-- stock location supersedes it; stocktake corrections are never current. Limited to the items of
-- the stocktake given.
CREATE PROCEDURE usp_ProcessMovement_CalcIsCurrent(IN StocktakeID INT)
BEGIN
  UPDATE Movement m
  SET m.IsCurrent = IF(m.MovementTypeID = 4, 0,
        IF(EXISTS (SELECT 1 FROM (SELECT c.MovementID, c.ProductID, c.ProductOptionID, c.StockLocationID, c.MovementDateTime
                                  FROM Movement c WHERE c.MovementTypeID = 3) c
                   WHERE c.ProductID = m.ProductID AND c.ProductOptionID <=> m.ProductOptionID AND c.StockLocationID = m.StockLocationID
                     AND (c.MovementDateTime > m.MovementDateTime OR (c.MovementDateTime = m.MovementDateTime AND c.MovementID > m.MovementID))), 0, 1))
  WHERE StocktakeID IS NULL
     OR EXISTS (SELECT 1 FROM StocktakeItem i WHERE i.StockTakeID = StocktakeID AND i.ProductID = m.ProductID
                AND i.ProductOptionID <=> m.ProductOptionID AND i.StockLocationID = m.StockLocationID);
END//

-- Brings CurrentStock up to date with the current movements for the rows matching the filters
-- (rows keep their ids, so screens holding one can read it again); the overnight run first
-- recalculates which movements are current.
CREATE PROCEDURE usp_ProcessMovement_PopulateCurrentStock(IN LocationID INT, IN ProductID INT, IN PurchaseOrderID INT, IN StockLocationID INT,
  IN IsOvernight TINYINT(1))
BEGIN
  IF COALESCE(IsOvernight, 0) = 1 THEN
    CALL usp_ProcessMovement_CalcIsCurrent(NULL);
  END IF;
  UPDATE CurrentStock c JOIN StockLocation s ON s.StockLocationID = c.StockLocationID
  SET c.StockQty = fn_StockQty(c.ProductID, c.ProductOptionID, c.StockLocationID)
  WHERE (LocationID IS NULL OR s.LocationID = LocationID) AND (ProductID IS NULL OR c.ProductID = ProductID)
    AND (StockLocationID IS NULL OR c.StockLocationID = StockLocationID)
    AND (PurchaseOrderID IS NULL OR c.ProductID IN (SELECT l.ProductID FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID));
  INSERT INTO CurrentStock (ProductID, ProductOptionID, StockLocationID, StockQty)
  SELECT m.ProductID, m.ProductOptionID, m.StockLocationID, SUM(m.ItemQty)
  FROM Movement m JOIN StockLocation s ON s.StockLocationID = m.StockLocationID
  WHERE m.IsCurrent = 1 AND (LocationID IS NULL OR s.LocationID = LocationID) AND (ProductID IS NULL OR m.ProductID = ProductID)
    AND (StockLocationID IS NULL OR m.StockLocationID = StockLocationID)
    AND (PurchaseOrderID IS NULL OR m.ProductID IN (SELECT l.ProductID FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID))
    AND NOT EXISTS (SELECT 1 FROM CurrentStock c WHERE c.ProductID = m.ProductID AND c.ProductOptionID <=> m.ProductOptionID
                    AND c.StockLocationID = m.StockLocationID)
  GROUP BY m.ProductID, m.ProductOptionID, m.StockLocationID;
END//

CREATE PROCEDURE usp_GetMovement_CurrentStock(IN DBSearchText VARCHAR(255), IN CurrentStockID INT, IN ProductID INT, IN ProductTypeID INT,
  IN StockLocationID INT)
BEGIN
  SELECT c.CurrentStockID, c.ProductID, fn_StockProductCode(c.ProductID) AS ProductCode, p.ProductName, p.IsConsumable,
         c.ProductOptionID, po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName, c.StockLocationID, s.StockLocationName,
         s.LocationID, l.LocationName, c.StockQty, c.Notes
  FROM CurrentStock c
  JOIN StockLocation s ON s.StockLocationID = c.StockLocationID
  JOIN Location l ON l.LocationID = s.LocationID
  JOIN Product p ON p.ProductID = c.ProductID
  LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = c.ProductOptionID
  WHERE (DBSearchText IS NULL OR DBSearchText = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
         OR fn_StockProductCode(c.ProductID) LIKE CONCAT('%', DBSearchText, '%'))
    AND (CurrentStockID IS NULL OR c.CurrentStockID = CurrentStockID) AND (ProductID IS NULL OR c.ProductID = ProductID)
    AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID) AND (StockLocationID IS NULL OR c.StockLocationID = StockLocationID)
  ORDER BY p.ProductName, po.ProductOptionName, s.StockLocationName;
END//

-- Adds a movement and refreshes the current stock of its product / option / stock location.
CREATE PROCEDURE usp_StockAddMovement(IN MovementTypeID INT, IN ProductID INT, IN ProductOptionID INT, IN StockLocationID INT,
  IN ItemQty DECIMAL(18,4), IN Notes TEXT, IN PurchaseOrderLineID INT, IN StockTakeID INT, IN IsCurrent TINYINT(1), OUT MovementID INT)
BEGIN
  INSERT INTO Movement (MovementTypeID, MovementDateTime, ProductID, ProductOptionID, StockLocationID, ItemQty, Notes,
                        PurchaseOrderLineID, StockTakeID, IsCurrent, AddedByUID)
  VALUES (MovementTypeID, NOW(), ProductID, ProductOptionID, StockLocationID, ItemQty, Notes, PurchaseOrderLineID, StockTakeID,
          IsCurrent, fn_CurrentDBUserID());
  SET MovementID = LAST_INSERT_ID();
  CALL usp_StockRefreshCurrentStock(ProductID, ProductOptionID, StockLocationID);
END//

CREATE PROCEDURE usp_StockRefreshCurrentStock(IN ProductID INT, IN ProductOptionID INT, IN StockLocationID INT)
BEGIN
  DECLARE vQty DECIMAL(18,4) DEFAULT fn_StockQty(ProductID, ProductOptionID, StockLocationID);
  IF fn_StockCurrentStockID(ProductID, ProductOptionID, StockLocationID) IS NULL THEN
    INSERT INTO CurrentStock (ProductID, ProductOptionID, StockLocationID, StockQty) VALUES (ProductID, ProductOptionID, StockLocationID, vQty);
  ELSE
    UPDATE CurrentStock c SET c.StockQty = vQty
    WHERE c.ProductID = ProductID AND c.ProductOptionID <=> ProductOptionID AND c.StockLocationID = StockLocationID;
  END IF;
END//

CREATE PROCEDURE usp_StockCheckItem(IN ProductID INT, IN ProductOptionID INT, IN StockLocationID INT)
BEGIN
  IF ProductID IS NULL OR NOT EXISTS (SELECT 1 FROM Product p WHERE p.ProductID = ProductID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Product is required';
  END IF;
  IF ProductOptionID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM ProductOption o WHERE o.ProductOptionID = ProductOptionID AND o.ProductID = ProductID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Product Option does not belong to the Product';
  END IF;
  IF StockLocationID IS NULL OR NOT EXISTS (SELECT 1 FROM StockLocation s WHERE s.StockLocationID = StockLocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stock Location is required';
  END IF;
END//

-- Stock add / scrap / correction: the InputOutput value comes back as the current-stock row of
-- the product / option / stock location, which the screens show next.
CREATE PROCEDURE usp_ProcessMovement_StockAdd(INOUT MovementID INT, IN Notes TEXT, IN ProductID INT, IN ProductOptionID INT,
  IN StockLocationID INT, IN StockQty DECIMAL(18,4))
BEGIN
  CALL usp_StockCheckItem(ProductID, ProductOptionID, StockLocationID);
  IF StockQty IS NULL OR StockQty <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to add must be greater than zero';
  END IF;
  CALL usp_StockAddMovement(13, ProductID, ProductOptionID, StockLocationID, StockQty, Notes, NULL, NULL, 1, MovementID);
  SET MovementID = fn_StockCurrentStockID(ProductID, ProductOptionID, StockLocationID);
END//

CREATE PROCEDURE usp_ProcessMovement_StockScrap(INOUT MovementID INT, IN Notes TEXT, IN ProductID INT, IN ProductOptionID INT,
  IN StockLocationID INT, IN StockQty DECIMAL(18,4))
BEGIN
  CALL usp_StockCheckItem(ProductID, ProductOptionID, StockLocationID);
  IF StockQty IS NULL OR StockQty <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to scrap must be greater than zero';
  END IF;
  IF StockQty > fn_StockQty(ProductID, ProductOptionID, StockLocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to scrap is more than the stock at this location';
  END IF;
  CALL usp_StockAddMovement(9, ProductID, ProductOptionID, StockLocationID, -StockQty, Notes, NULL, NULL, 1, MovementID);
  SET MovementID = fn_StockCurrentStockID(ProductID, ProductOptionID, StockLocationID);
END//

-- Sets the stock at a location to the actual quantity counted.
CREATE PROCEDURE usp_ProcessMovement_StockCorrection(IN ActualQty DECIMAL(18,4), INOUT MovementID INT, IN Notes TEXT, IN ProductID INT,
  IN ProductOptionID INT, IN StockLocationID INT)
BEGIN
  DECLARE vDiff DECIMAL(18,4);
  CALL usp_StockCheckItem(ProductID, ProductOptionID, StockLocationID);
  IF ActualQty IS NULL OR ActualQty < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The actual quantity cannot be negative';
  END IF;
  SET vDiff = ActualQty - fn_StockQty(ProductID, ProductOptionID, StockLocationID);
  IF vDiff = 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The actual quantity is the same as the stock at this location';
  END IF;
  CALL usp_StockAddMovement(5, ProductID, ProductOptionID, StockLocationID, vDiff, Notes, NULL, NULL, 1, MovementID);
  SET MovementID = fn_StockCurrentStockID(ProductID, ProductOptionID, StockLocationID);
END//

-- Moves stock between two locations. Without a location to move from, the one (other than the
-- destination) holding most of the product / option is used. The InputOutput value comes back as
-- the current-stock row at the destination, which the screen shows next.
CREATE PROCEDURE usp_ProcessMovement_StockMove(IN FromStockLocationID INT, IN Notes TEXT, INOUT ProductID INT, IN ProductOptionID INT,
  IN StockQty DECIMAL(18,4), IN ToStockLocationID INT)
BEGIN
  DECLARE vID INT;
  IF FromStockLocationID IS NULL THEN
    SET FromStockLocationID = (SELECT c.StockLocationID FROM CurrentStock c
                               WHERE c.ProductID = ProductID AND c.ProductOptionID <=> ProductOptionID AND c.StockLocationID <> COALESCE(ToStockLocationID, 0)
                               ORDER BY c.StockQty DESC LIMIT 1);
  END IF;
  CALL usp_StockCheckItem(ProductID, ProductOptionID, FromStockLocationID);
  CALL usp_StockCheckItem(ProductID, ProductOptionID, ToStockLocationID);
  IF FromStockLocationID = ToStockLocationID THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The stock locations to move from and to must be different';
  END IF;
  IF StockQty IS NULL OR StockQty <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to move must be greater than zero';
  END IF;
  IF StockQty > fn_StockQty(ProductID, ProductOptionID, FromStockLocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to move is more than the stock at this location';
  END IF;
  CALL usp_StockAddMovement(8, ProductID, ProductOptionID, FromStockLocationID, -StockQty, Notes, NULL, NULL, 1, vID);
  CALL usp_StockAddMovement(7, ProductID, ProductOptionID, ToStockLocationID, StockQty, Notes, NULL, NULL, 1, vID);
  SET ProductID = fn_StockCurrentStockID(ProductID, ProductOptionID, ToStockLocationID);
END//

CREATE PROCEDURE usp_SaveMovement(IN ItemQty DECIMAL(18,4), IN MovementDateTime DATETIME, INOUT MovementID INT, IN MovementTypeID INT,
  IN Notes TEXT, IN ProductID INT, IN ProductOptionID INT, IN PurchaseOrderCreditLineID INT, IN PurchaseOrderLineID INT,
  IN StockLocationID INT, IN StocktakeID INT)
BEGIN
  DECLARE vOldProduct INT; DECLARE vOldOption INT; DECLARE vOldLocation INT;
  CALL usp_StockCheckItem(ProductID, ProductOptionID, StockLocationID);
  IF ItemQty IS NULL OR NOT EXISTS (SELECT 1 FROM MovementType t WHERE t.MovementTypeID = MovementTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Movement Type and quantity are required';
  END IF;
  IF COALESCE(MovementID, 0) = 0 THEN
    INSERT INTO Movement (MovementTypeID, MovementDateTime, ProductID, ProductOptionID, StockLocationID, ItemQty, Notes,
                          PurchaseOrderLineID, PurchaseOrderCreditLineID, StockTakeID, IsCurrent, AddedByUID)
    VALUES (MovementTypeID, COALESCE(MovementDateTime, NOW()), ProductID, ProductOptionID, StockLocationID, ItemQty, Notes,
            PurchaseOrderLineID, PurchaseOrderCreditLineID, StocktakeID, IF(MovementTypeID = 4, 0, 1), fn_CurrentDBUserID());
    SET MovementID = LAST_INSERT_ID();
  ELSE
    SELECT m.ProductID, m.ProductOptionID, m.StockLocationID INTO vOldProduct, vOldOption, vOldLocation FROM Movement m WHERE m.MovementID = MovementID;
    UPDATE Movement m SET m.MovementTypeID = MovementTypeID, m.MovementDateTime = COALESCE(MovementDateTime, m.MovementDateTime),
           m.ProductID = ProductID, m.ProductOptionID = ProductOptionID, m.StockLocationID = StockLocationID, m.ItemQty = ItemQty,
           m.Notes = Notes, m.PurchaseOrderLineID = PurchaseOrderLineID, m.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID,
           m.StockTakeID = StocktakeID
    WHERE m.MovementID = MovementID;
    IF vOldProduct IS NOT NULL THEN
      CALL usp_StockRefreshCurrentStock(vOldProduct, vOldOption, vOldLocation);
    END IF;
  END IF;
  CALL usp_StockRefreshCurrentStock(ProductID, ProductOptionID, StockLocationID);
END//

-- Checks in a delivery against a purchase order: one line with the quantities given, or (no
-- line given) every line of the order with its outstanding quantity, into the depot's default
-- stock location. Updates the lines' delivery quantities and statuses and the order's status.
CREATE PROCEDURE usp_ProcessMovement_PurchaseStockDelivery(IN DeliveryFromDate DATE, IN DeliveryLocationID INT, IN DeliveryQty DECIMAL(18,4),
  IN DeliveryStockLocationID INT, IN DeliveryToDate DATE, IN FaultyQty DECIMAL(18,4), IN NonDeliveryQty DECIMAL(18,4), IN Notes TEXT,
  INOUT PurchaseOrderID INT, IN PurchaseOrderLineID INT, IN PurchaseOrderNo INT, IN RejectQty DECIMAL(18,4), IN SupplierID INT)
BEGIN
  DECLARE vOrder INT; DECLARE vStatus INT; DECLARE vLocation INT; DECLARE vStockLocation INT; DECLARE vID INT;
  DECLARE vLine INT; DECLARE vProduct INT; DECLARE vOption INT; DECLARE vQty DECIMAL(18,4);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cLines CURSOR FOR
    SELECT l.PurchaseOrderLineID, l.ProductID, l.ProductOptionID,
           GREATEST(0, l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty)
    FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = vOrder;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;

  SET vOrder = COALESCE(PurchaseOrderID, (SELECT l.PurchaseOrderID FROM PurchaseOrderLine l WHERE l.PurchaseOrderLineID = PurchaseOrderLineID),
                        (SELECT o.PurchaseOrderID FROM PurchaseOrder o WHERE o.PurchaseOrderNo = PurchaseOrderNo));
  SELECT o.OrderStatusID, COALESCE(DeliveryLocationID, o.DeliveryLocationID) INTO vStatus, vLocation FROM PurchaseOrder o WHERE o.PurchaseOrderID = vOrder;
  IF vStatus IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Purchase Order was not found';
  END IF;
  IF vStatus IN (1, 8, 10, 11) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Deliveries can only be checked in against a confirmed or sent Purchase Order';
  END IF;
  SET vLocation = COALESCE(vLocation, (SELECT MIN(l.LocationID) FROM Location l));
  SET vStockLocation = COALESCE(DeliveryStockLocationID, (SELECT l.DefaultStockLocationID FROM Location l WHERE l.LocationID = vLocation),
                                (SELECT MIN(s.StockLocationID) FROM StockLocation s WHERE s.LocationID = vLocation));
  IF vStockLocation IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The delivery Stock Location is required';
  END IF;

  IF PurchaseOrderLineID IS NOT NULL THEN
    SELECT l.ProductID, l.ProductOptionID INTO vProduct, vOption FROM PurchaseOrderLine l
    WHERE l.PurchaseOrderLineID = PurchaseOrderLineID AND l.PurchaseOrderID = vOrder;
    IF vProduct IS NULL THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Purchase Order Line was not found';
    END IF;
    IF COALESCE(DeliveryQty, 0) < 0 OR COALESCE(FaultyQty, 0) < 0 OR COALESCE(NonDeliveryQty, 0) < 0 OR COALESCE(RejectQty, 0) < 0 THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Delivery quantities cannot be negative';
    END IF;
    IF COALESCE(DeliveryQty, 0) + COALESCE(FaultyQty, 0) + COALESCE(NonDeliveryQty, 0) + COALESCE(RejectQty, 0) = 0 THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Enter a quantity delivered, faulty, rejected or not delivered';
    END IF;
    UPDATE PurchaseOrderLine l SET l.DeliveryQty = l.DeliveryQty + COALESCE(DeliveryQty, 0), l.FaultyQty = l.FaultyQty + COALESCE(FaultyQty, 0),
           l.NonDeliveryQty = l.NonDeliveryQty + COALESCE(NonDeliveryQty, 0), l.RejectQty = l.RejectQty + COALESCE(RejectQty, 0),
           l.LastDeliveryDateTime = NOW()
    WHERE l.PurchaseOrderLineID = PurchaseOrderLineID;
    IF COALESCE(DeliveryQty, 0) > 0 THEN
      CALL usp_StockAddMovement(11, vProduct, vOption, vStockLocation, DeliveryQty, Notes, PurchaseOrderLineID, NULL, 1, vID);
    END IF;
    IF COALESCE(FaultyQty, 0) > 0 THEN
      CALL usp_StockAddMovement(14, vProduct, vOption, vStockLocation, 0, CONCAT_WS(' ', CONCAT(FaultyQty, ' faulty'), Notes), PurchaseOrderLineID, NULL, 1, vID);
    END IF;
  ELSE
    OPEN cLines;
    l1: LOOP
      FETCH cLines INTO vLine, vProduct, vOption, vQty;
      IF vDone = 1 THEN LEAVE l1; END IF;
      IF vQty > 0 THEN
        UPDATE PurchaseOrderLine l SET l.DeliveryQty = l.DeliveryQty + vQty, l.LastDeliveryDateTime = NOW() WHERE l.PurchaseOrderLineID = vLine;
        CALL usp_StockAddMovement(11, vProduct, vOption, vStockLocation, vQty, Notes, vLine, NULL, 1, vID);
      END IF;
    END LOOP;
    CLOSE cLines;
  END IF;

  -- Delivery status of the lines: 1 undelivered, 2 delivered, 4 partially, 5 over-delivered.
  UPDATE PurchaseOrderLine l SET l.DeliveryStatusID = CASE
      WHEN l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty = 0 THEN 1
      WHEN l.DeliveryQty > l.ItemQty THEN 5
      WHEN l.DeliveryQty + l.NonDeliveryQty + l.RejectQty + l.FaultyQty >= l.ItemQty THEN 2
      ELSE 4 END
  WHERE l.PurchaseOrderID = vOrder;
  -- Order status: 5 partially delivered, 6 delivered, 7 over-delivered.
  UPDATE PurchaseOrder o SET o.LastDeliveryDateTime = NOW(), o.OrderStatusID = CASE
      WHEN EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = o.PurchaseOrderID AND l.DeliveryStatusID = 5) THEN 7
      WHEN NOT EXISTS (SELECT 1 FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = o.PurchaseOrderID AND l.DeliveryStatusID IN (1, 4)) THEN 6
      ELSE 5 END
  WHERE o.PurchaseOrderID = vOrder;
  SET PurchaseOrderID = vOrder;
END//

-- Current stock by product / option over a depot's stock locations, with what jobs hold of it.
CREATE PROCEDURE usp_GetMovement_CurrentTotalStock(IN DBSearchText VARCHAR(255), IN HasUnAllocatedStock TINYINT(1), IN LocationID INT,
  IN ProductID INT, IN ProductTypeID INT)
BEGIN
  SELECT x.*, fn_Bit(x.UnAllocatedStockQty > 0) AS HasUnAllocatedStock, CAST(x.StockQty * x.ItemCostPrice AS DECIMAL(19,4)) AS TotalStockValue,
         fn_Int(CASE WHEN x.StockQty <= 0 THEN 3 WHEN x.UnAllocatedStockQty <= 0 THEN 2 ELSE 1 END) AS TrafficLightID
  FROM (
    SELECT c.ProductID, fn_StockProductCode(c.ProductID) AS ProductCode, p.ProductName, p.IsConsumable, po.ProductOptionName,
           p.ProductTypeID, pt.ProductTypeName, s.LocationID,
           CAST(SUM(c.StockQty) AS DECIMAL(18,4)) AS StockQty,
           CAST(LEAST(SUM(c.StockQty), GREATEST(0, fn_StockAllocatedQty(c.ProductID, c.ProductOptionID))) AS DECIMAL(18,4)) AS AllocatedStockQty,
           CAST(SUM(c.StockQty) - LEAST(SUM(c.StockQty), GREATEST(0, fn_StockAllocatedQty(c.ProductID, c.ProductOptionID))) AS DECIMAL(18,4)) AS UnAllocatedStockQty,
           fn_StockItemCostPrice(c.ProductID) AS ItemCostPrice
    FROM CurrentStock c
    JOIN StockLocation s ON s.StockLocationID = c.StockLocationID
    JOIN Product p ON p.ProductID = c.ProductID
    LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
    LEFT JOIN ProductOption po ON po.ProductOptionID = c.ProductOptionID
    WHERE (LocationID IS NULL OR s.LocationID = LocationID) AND (ProductID IS NULL OR c.ProductID = ProductID)
      AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
      AND (DBSearchText IS NULL OR DBSearchText = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
           OR fn_StockProductCode(c.ProductID) LIKE CONCAT('%', DBSearchText, '%'))
    GROUP BY c.ProductID, c.ProductOptionID, s.LocationID
  ) x
  WHERE (COALESCE(HasUnAllocatedStock, 0) = 0 OR x.UnAllocatedStockQty > 0)
  ORDER BY x.ProductName, x.ProductOptionName;
END//

-- Stock requirements: per product / option, what open jobs still need, what is in stock and on
-- order, and what to buy from the current supplier to meet the needs and the target stock.
CREATE PROCEDURE usp_GetMovement_CurrentStockReq(IN ClientID INT, IN IsConsumable TINYINT(1), IN IsPurchaseReq TINYINT(1), IN JobID INT,
  IN ProductID INT, IN ProductTypeID INT, IN SupplierID INT)
BEGIN
  -- The jobs' needs go to a temporary table first: MariaDB re-executes a procedure's derived table
  -- with outer references wrongly on the next call in the same connection.
  DROP TEMPORARY TABLE IF EXISTS tmpStockReq;
  CREATE TEMPORARY TABLE tmpStockReq AS
    SELECT i.ProductID, i.ProductOptionID, MIN(j.ClientID) AS ClientID, IF(COUNT(DISTINCT j.JobID) = 1, MIN(j.JobID), NULL) AS JobID,
           SUM(fn_StockJobBOMQty(j.JobID, i.ProductID, i.ProductOptionID)) AS BOMQty,
           SUM(LEAST(fn_StockJobUsedQty(j.JobID, i.ProductID, i.ProductOptionID), fn_StockJobBOMQty(j.JobID, i.ProductID, i.ProductOptionID))) AS UsedQty
    FROM (SELECT DISTINCT jp.JobID, ji.ProductID, ji.ProductOptionID FROM JobProductItem ji JOIN JobProduct jp ON jp.JobProductID = ji.JobProductID) i
    JOIN Job j ON j.JobID = i.JobID
    WHERE j.JobStatusID NOT IN (3, 4) AND (ClientID IS NULL OR j.ClientID = ClientID) AND (JobID IS NULL OR j.JobID = JobID)
    GROUP BY i.ProductID, i.ProductOptionID
    UNION ALL
    SELECT p2.ProductID, NULL, NULL, NULL, 0, 0 FROM Product p2
    WHERE p2.IsActive = 1 AND COALESCE(p2.TargetQty, 0) > 0 AND ClientID IS NULL AND JobID IS NULL
      AND NOT EXISTS (SELECT 1 FROM JobProductItem ji2 JOIN JobProduct jp2 ON jp2.JobProductID = ji2.JobProductID JOIN Job j2 ON j2.JobID = jp2.JobID
                      WHERE ji2.ProductID = p2.ProductID AND ji2.ProductOptionID IS NULL AND j2.JobStatusID NOT IN (3, 4));
  SELECT y.*,
         fn_Bit(y.PurchaseQty > 0) AS IsPurchaseReq,
         CAST(CEILING(y.PurchaseQty / GREATEST(COALESCE(y.BatchSize, 1), 1)) AS DECIMAL(18,4)) AS ReqBatchQty,
         CAST(CEILING(y.PurchaseQty / GREATEST(COALESCE(y.BatchSize, 1), 1)) * GREATEST(COALESCE(y.BatchSize, 1), 1) AS DECIMAL(18,4)) AS ReqItemQty,
         CAST(CEILING(y.PurchaseQty / GREATEST(COALESCE(y.BatchSize, 1), 1)) * COALESCE(y.BatchPrice, 0) AS DECIMAL(19,4)) AS LinePrice,
         fn_Int(CASE WHEN y.PurchaseQty > 0 THEN 3 WHEN y.ProjectedStockQty < y.TargetQty THEN 2 ELSE 1 END) AS TrafficLightID
  FROM (
    SELECT x.*, CAST(x.StockQty + x.PendingQty - (x.BOMQty - x.UsedQty) AS DECIMAL(18,4)) AS ProjectedStockQty,
           CAST(GREATEST(0, x.BOMQty - x.UsedQty + x.TargetQty - x.StockQty - x.PendingQty) AS DECIMAL(18,4)) AS PurchaseQty,
           CAST(GREATEST(0, x.StockQty - x.AllocatedQty) AS DECIMAL(18,4)) AS UnAllocatedAvailableQty
    FROM (
      -- Rows are numbered before the purchase filter, as the per-job list numbers them.
      SELECT fn_Int(ROW_NUMBER() OVER (ORDER BY p.ProductName, po.ProductOptionName)) AS RowNo,
             k.ProductID, k.ProductOptionID, fn_StockProductCode(k.ProductID) AS ProductCode, p.ProductName, po.ProductOptionName,
             p.ProductTypeID, pt.ProductTypeName, p.IsConsumable, CAST(COALESCE(p.TargetQty, 0) AS DECIMAL(18,4)) AS TargetQty,
             CAST(k.BOMQty AS DECIMAL(18,4)) AS BOMQty, CAST(k.UsedQty AS DECIMAL(18,4)) AS UsedQty,
             CAST(fn_StockTotalQty(k.ProductID, k.ProductOptionID) AS DECIMAL(18,4)) AS StockQty,
             CAST(GREATEST(0, fn_StockAllocatedQty(k.ProductID, k.ProductOptionID)) AS DECIMAL(18,4)) AS AllocatedQty,
             CAST((SELECT COALESCE(SUM(GREATEST(0, l.ItemQty - l.DeliveryQty - l.NonDeliveryQty - l.RejectQty - l.FaultyQty)), 0)
                   FROM PurchaseOrderLine l JOIN PurchaseOrder o ON o.PurchaseOrderID = l.PurchaseOrderID
                   WHERE l.ProductID = k.ProductID AND l.ProductOptionID <=> k.ProductOptionID AND o.OrderStatusID IN (1, 4, 5, 11, 12)) AS DECIMAL(18,4)) AS PendingQty,
             sp.SupplierID, sup.SupplierName, sp.BatchPrice, sp.BatchSize, k.ClientID, k.JobID
      FROM tmpStockReq k
      JOIN Product p ON p.ProductID = k.ProductID
      LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
      LEFT JOIN ProductOption po ON po.ProductOptionID = k.ProductOptionID
      LEFT JOIN SupplierProduct sp ON sp.SupplierProductID = (SELECT s2.SupplierProductID FROM SupplierProduct s2 WHERE s2.ProductID = k.ProductID
                                                              ORDER BY s2.IsCurrent DESC, s2.IsActive DESC, s2.SupplierProductID DESC LIMIT 1)
      LEFT JOIN Supplier sup ON sup.SupplierID = sp.SupplierID
      WHERE (ProductID IS NULL OR k.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
        AND (COALESCE(IsConsumable, 0) = 0 OR p.IsConsumable = 1) AND (SupplierID IS NULL OR sp.SupplierID = SupplierID)
    ) x
  ) y
  WHERE (COALESCE(IsPurchaseReq, 0) = 0 OR y.PurchaseQty > 0)
  ORDER BY y.ProductName, y.ProductOptionName;
END//

-- Stock allocation ----------------------------------------------------------------------------

-- Allocates unallocated stock of a product / option to the open jobs that still need it (oldest
-- job first), and releases what jobs hold beyond their needs or beyond the stock there is.
CREATE PROCEDURE usp_StockAllocationBalance(IN ProductID INT, IN ProductOptionID INT, IN StockAllocationTypeID INT,
  IN PurchaseOrderLineID INT, IN MovementID INT)
BEGIN
  DECLARE vJob INT; DECLARE vNeed DECIMAL(18,4); DECLARE vHeld DECIMAL(18,4); DECLARE vFree DECIMAL(18,4); DECLARE vQty DECIMAL(18,4);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cJobs CURSOR FOR
    SELECT a.JobID, fn_StockJobNeedQty(a.JobID, ProductID, ProductOptionID), SUM(a.ItemQty) FROM StockAllocation a
    WHERE a.ProductID = ProductID AND a.ProductOptionID <=> ProductOptionID AND a.JobID IS NOT NULL
    GROUP BY a.JobID HAVING SUM(a.ItemQty) > 0 ORDER BY a.JobID DESC;
  DECLARE cNeeds CURSOR FOR
    SELECT j.JobID, fn_StockJobNeedQty(j.JobID, ProductID, ProductOptionID)
      - COALESCE((SELECT SUM(a.ItemQty) FROM StockAllocation a WHERE a.JobID = j.JobID AND a.ProductID = ProductID AND a.ProductOptionID <=> ProductOptionID), 0)
    FROM Job j
    WHERE j.JobStatusID NOT IN (3, 4)
      AND EXISTS (SELECT 1 FROM JobProductItem i JOIN JobProduct jp ON jp.JobProductID = i.JobProductID
                  WHERE jp.JobID = j.JobID AND i.ProductID = ProductID AND i.ProductOptionID <=> ProductOptionID)
    ORDER BY j.JobID;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;

  -- Release beyond needs (closed jobs need nothing).
  OPEN cJobs;
  l1: LOOP
    FETCH cJobs INTO vJob, vNeed, vHeld;
    IF vDone = 1 THEN LEAVE l1; END IF;
    IF (SELECT j.JobStatusID FROM Job j WHERE j.JobID = vJob) IN (3, 4) THEN SET vNeed = 0; END IF;
    IF vHeld > vNeed THEN
      INSERT INTO StockAllocation (StockAllocationTypeID, JobID, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, ItemQty, AddedByUID)
      VALUES (StockAllocationTypeID, vJob, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, vNeed - vHeld, fn_CurrentDBUserID());
    END IF;
  END LOOP;
  CLOSE cJobs;

  -- Release beyond the stock there is (latest jobs first).
  SET vFree = fn_StockTotalQty(ProductID, ProductOptionID) - fn_StockAllocatedQty(ProductID, ProductOptionID);
  IF vFree < 0 THEN
    SET vDone = 0;
    OPEN cJobs;
    l2: LOOP
      FETCH cJobs INTO vJob, vNeed, vHeld;
      IF vDone = 1 OR vFree >= 0 THEN LEAVE l2; END IF;
      SET vQty = LEAST(vHeld, -vFree);
      INSERT INTO StockAllocation (StockAllocationTypeID, JobID, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, ItemQty, AddedByUID)
      VALUES (StockAllocationTypeID, vJob, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, -vQty, fn_CurrentDBUserID());
      SET vFree = vFree + vQty;
    END LOOP;
    CLOSE cJobs;
  END IF;

  -- Allocate free stock to the jobs that need it.
  SET vDone = 0;
  OPEN cNeeds;
  l3: LOOP
    FETCH cNeeds INTO vJob, vNeed;
    IF vDone = 1 OR vFree <= 0 THEN LEAVE l3; END IF;
    IF vNeed > 0 THEN
      SET vQty = LEAST(vNeed, vFree);
      INSERT INTO StockAllocation (StockAllocationTypeID, JobID, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, ItemQty, AddedByUID)
      VALUES (StockAllocationTypeID, vJob, ProductID, ProductOptionID, PurchaseOrderLineID, MovementID, vQty, fn_CurrentDBUserID());
      SET vFree = vFree - vQty;
    END IF;
  END LOOP;
  CLOSE cNeeds;
END//

-- After a stock change: rebalances the allocations of its product / option. The screens pass the
-- current-stock row they show and the stocktake passes its movements, so the id is taken as
-- either (rebalancing a product twice changes nothing).
CREATE PROCEDURE usp_ProcessStockAllocation_Correction(INOUT MovementID INT)
BEGIN
  DECLARE vProduct INT; DECLARE vOption INT; DECLARE vLine INT;
  SELECT m.ProductID, m.ProductOptionID, m.PurchaseOrderLineID INTO vProduct, vOption, vLine FROM Movement m WHERE m.MovementID = MovementID;
  IF vProduct IS NOT NULL THEN
    CALL usp_StockAllocationBalance(vProduct, vOption, 4, vLine, MovementID);
  END IF;
  SET vProduct = NULL;
  SELECT c.ProductID, c.ProductOptionID INTO vProduct, vOption FROM CurrentStock c WHERE c.CurrentStockID = MovementID;
  IF vProduct IS NOT NULL THEN
    CALL usp_StockAllocationBalance(vProduct, vOption, 4, NULL, NULL);
  END IF;
END//

-- After a delivery: allocates the delivered stock of each line of the order to the jobs needing it.
CREATE PROCEDURE usp_ProcessStockAllocation_StockDelivery(IN PurchaseOrderID INT)
BEGIN
  DECLARE vLine INT; DECLARE vProduct INT; DECLARE vOption INT;
  DECLARE vDone INT DEFAULT 0;
  DECLARE cLines CURSOR FOR SELECT l.PurchaseOrderLineID, l.ProductID, l.ProductOptionID FROM PurchaseOrderLine l WHERE l.PurchaseOrderID = PurchaseOrderID;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  IF NOT EXISTS (SELECT 1 FROM PurchaseOrder o WHERE o.PurchaseOrderID = PurchaseOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Purchase Order was not found';
  END IF;
  OPEN cLines;
  l1: LOOP
    FETCH cLines INTO vLine, vProduct, vOption;
    IF vDone = 1 THEN LEAVE l1; END IF;
    CALL usp_StockAllocationBalance(vProduct, vOption, 2, vLine, NULL);
  END LOOP;
  CLOSE cLines;
END//

-- Rebalances the allocations of every product / option in stock or allocated.
CREATE PROCEDURE usp_ProcessStockAllocation_StockRequired()
BEGIN
  DECLARE vProduct INT; DECLARE vOption INT; DECLARE vCount INT DEFAULT 0;
  DECLARE vDone INT DEFAULT 0;
  DECLARE cItems CURSOR FOR
    SELECT DISTINCT x.ProductID, x.ProductOptionID FROM (
      SELECT c.ProductID, c.ProductOptionID FROM CurrentStock c
      UNION SELECT a.ProductID, a.ProductOptionID FROM StockAllocation a) x;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cItems;
  l1: LOOP
    FETCH cItems INTO vProduct, vOption;
    IF vDone = 1 THEN LEAVE l1; END IF;
    CALL usp_StockAllocationBalance(vProduct, vOption, 3, NULL, NULL);
    SET vCount = vCount + 1;
  END LOOP;
  CLOSE cItems;
  SET @msg = CONCAT(vCount, ' product(s) reconciled');
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

CREATE PROCEDURE usp_GetStockAllocation(IN DBSearchText VARCHAR(255), IN ClientID INT, IN JobID INT, IN ProductID INT, IN ProductTypeID INT,
  IN PurchaseOrderID INT)
BEGIN
  SELECT a.StockAllocationID, a.JobID, j.JobNo, j.ClientID, a.ProductID, fn_StockProductCode(a.ProductID) AS ProductCode, p.ProductName,
         po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName, l.PurchaseOrderID,
         CONCAT(ufn_PurchaseOrderNoText(o.PurchaseOrderNo), '/', l.PurchaseOrderLineNo) AS PurchaseOrderLineNoText, sup.SupplierName, ds.DeliveryStatusName,
         a.ItemQty, COALESCE(l.ItemPrice, fn_StockItemCostPrice(a.ProductID)) AS ItemPrice,
         CAST(a.ItemQty * COALESCE(l.ItemPrice, fn_StockItemCostPrice(a.ProductID)) AS DECIMAL(19,4)) AS LinePrice,
         CAST(COALESCE(o.DeliveryExcVAT * l.LinePrice / NULLIF(o.GoodsExcVAT, 0) * a.ItemQty / NULLIF(l.ItemQty, 0), 0) AS DECIMAL(19,4)) AS DeliveryPrice,
         CAST(a.ItemQty * COALESCE(l.ItemPrice, fn_StockItemCostPrice(a.ProductID))
              + COALESCE(o.DeliveryExcVAT * l.LinePrice / NULLIF(o.GoodsExcVAT, 0) * a.ItemQty / NULLIF(l.ItemQty, 0), 0) AS DECIMAL(19,4)) AS TotalLinePrice
  FROM StockAllocation a
  LEFT JOIN Job j ON j.JobID = a.JobID
  JOIN Product p ON p.ProductID = a.ProductID
  LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = a.ProductOptionID
  LEFT JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = a.PurchaseOrderLineID
  LEFT JOIN PurchaseOrder o ON o.PurchaseOrderID = l.PurchaseOrderID
  LEFT JOIN Supplier sup ON sup.SupplierID = o.SupplierID
  LEFT JOIN DeliveryStatus ds ON ds.DeliveryStatusID = l.DeliveryStatusID
  WHERE (DBSearchText IS NULL OR DBSearchText = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%')
         OR fn_StockProductCode(a.ProductID) LIKE CONCAT('%', DBSearchText, '%'))
    AND (ClientID IS NULL OR j.ClientID = ClientID) AND (JobID IS NULL OR a.JobID = JobID)
    AND (ProductID IS NULL OR a.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (PurchaseOrderID IS NULL OR l.PurchaseOrderID = PurchaseOrderID)
  ORDER BY a.StockAllocationID;
END//

-- What each job holds, by product / option and purchase order line. RowID is the group's first
-- allocation row.
CREATE PROCEDURE usp_GetStockAllocation_Available_List(IN DBSearchText VARCHAR(255), IN ClientID INT, IN JobID INT, IN ProductID INT,
  IN ProductTypeID INT)
BEGIN
  SELECT fn_Int(MIN(a.StockAllocationID)) AS RowID, a.JobID, j.JobNo, j.ClientID, c.ClientName, j.StartDate, a.ProductID,
         fn_StockProductCode(a.ProductID) AS ProductCode, p.ProductName, po.ProductOptionName, p.ProductTypeID, pt.ProductTypeName,
         MAX(CONCAT(ufn_PurchaseOrderNoText(o.PurchaseOrderNo), '/', l.PurchaseOrderLineNo)) AS PurchaseOrderLineNoText,
         CAST(SUM(a.ItemQty) AS DECIMAL(18,4)) AS AllocatedQty
  FROM StockAllocation a
  JOIN Job j ON j.JobID = a.JobID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  JOIN Product p ON p.ProductID = a.ProductID
  LEFT JOIN ProductType pt ON pt.ProductTypeID = p.ProductTypeID
  LEFT JOIN ProductOption po ON po.ProductOptionID = a.ProductOptionID
  LEFT JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = a.PurchaseOrderLineID
  LEFT JOIN PurchaseOrder o ON o.PurchaseOrderID = l.PurchaseOrderID
  WHERE (DBSearchText IS NULL OR DBSearchText = '' OR p.ProductName LIKE CONCAT('%', DBSearchText, '%') OR c.ClientName LIKE CONCAT('%', DBSearchText, '%')
         OR CAST(j.JobNo AS CHAR) = DBSearchText)
    AND (ClientID IS NULL OR j.ClientID = ClientID) AND (JobID IS NULL OR a.JobID = JobID)
    AND (ProductID IS NULL OR a.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
  GROUP BY a.JobID, a.ProductID, a.ProductOptionID, a.PurchaseOrderLineID
  HAVING SUM(a.ItemQty) > 0
  ORDER BY j.JobNo, p.ProductName;
END//

-- A row without a purchase order line gives its RowID, negated, as its PurchaseOrderLineID: the
-- key by which the transfer finds the row.
CREATE PROCEDURE usp_GetStockAllocation_Available(IN RowID INT)
BEGIN
  SELECT fn_Int(MIN(a.StockAllocationID)) AS RowID, a.JobID, CONCAT_WS(' - ', j.JobNo, c.ClientName) AS JobFullName, a.ProductID,
         a.ProductOptionID, CONCAT_WS(' - ', p.ProductName, po.ProductOptionName) AS ProductOptionFullName,
         fn_Int(COALESCE(a.PurchaseOrderLineID, -MIN(a.StockAllocationID))) AS PurchaseOrderLineID,
         MAX(CONCAT(ufn_PurchaseOrderNoText(o.PurchaseOrderNo), '/', l.PurchaseOrderLineNo)) AS PurchaseOrderLineNoText,
         CAST(SUM(a.ItemQty) AS DECIMAL(18,4)) AS ItemQty, fn_Int(NULL) AS ToJobID
  FROM StockAllocation a
  JOIN StockAllocation r ON r.StockAllocationID = RowID AND r.JobID = a.JobID AND r.ProductID = a.ProductID
       AND r.ProductOptionID <=> a.ProductOptionID AND r.PurchaseOrderLineID <=> a.PurchaseOrderLineID
  JOIN Job j ON j.JobID = a.JobID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  JOIN Product p ON p.ProductID = a.ProductID
  LEFT JOIN ProductOption po ON po.ProductOptionID = a.ProductOptionID
  LEFT JOIN PurchaseOrderLine l ON l.PurchaseOrderLineID = a.PurchaseOrderLineID
  LEFT JOIN PurchaseOrder o ON o.PurchaseOrderID = l.PurchaseOrderID
  GROUP BY a.JobID, a.ProductID, a.ProductOptionID, a.PurchaseOrderLineID;
END//

-- Moves allocated stock from one job to another: the job's allocation of the purchase order line,
-- or of the row whose negated RowID is given. The InputOutput value comes back as the RowID of
-- the receiving job's allocation.
CREATE PROCEDURE usp_ProcessStockAllocation_Transfer(IN ItemQty DECIMAL(18,4), IN JobID INT, INOUT PurchaseOrderLineID INT, IN ToJobID INT)
BEGIN
  DECLARE vProduct INT; DECLARE vOption INT; DECLARE vHeld DECIMAL(18,4); DECLARE vLine INT;
  IF ToJobID IS NULL OR NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = ToJobID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job to transfer to is required';
  END IF;
  IF ToJobID = JobID THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job to transfer to must be a different Job';
  END IF;
  IF ItemQty IS NULL OR ItemQty <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to transfer must be greater than zero';
  END IF;
  SELECT a.ProductID, a.ProductOptionID, a.PurchaseOrderLineID, SUM(a.ItemQty) INTO vProduct, vOption, vLine, vHeld
  FROM StockAllocation a
  WHERE a.JobID = JobID AND (a.PurchaseOrderLineID <=> PurchaseOrderLineID
    OR EXISTS (SELECT 1 FROM StockAllocation r WHERE r.StockAllocationID = -PurchaseOrderLineID AND r.JobID = a.JobID
               AND r.ProductID = a.ProductID AND r.ProductOptionID <=> a.ProductOptionID AND r.PurchaseOrderLineID <=> a.PurchaseOrderLineID))
  GROUP BY a.ProductID, a.ProductOptionID, a.PurchaseOrderLineID
  HAVING SUM(a.ItemQty) > 0
  ORDER BY (a.PurchaseOrderLineID <=> PurchaseOrderLineID) DESC
  LIMIT 1;
  IF vProduct IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Job holds no allocated stock of this line';
  END IF;
  IF ItemQty > vHeld THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The quantity to transfer is more than the Job holds';
  END IF;
  IF (SELECT j.JobStatusID FROM Job j WHERE j.JobID = ToJobID) IN (3, 4) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Stock cannot be transferred to a completed or cancelled Job';
  END IF;
  INSERT INTO StockAllocation (StockAllocationTypeID, JobID, ProductID, ProductOptionID, PurchaseOrderLineID, ItemQty, AddedByUID)
  VALUES (7, JobID, vProduct, vOption, vLine, -ItemQty, fn_CurrentDBUserID()),
         (7, ToJobID, vProduct, vOption, vLine, ItemQty, fn_CurrentDBUserID());
  SET PurchaseOrderLineID = (SELECT MIN(a.StockAllocationID) FROM StockAllocation a WHERE a.JobID = ToJobID AND a.ProductID = vProduct
                             AND a.ProductOptionID <=> vOption AND a.PurchaseOrderLineID <=> vLine);
END//

-- Stocktakes ----------------------------------------------------------------------------------

CREATE PROCEDURE usp_GetStockTake(IN StocktakeID INT)
BEGIN
  SELECT s.StockTakeID AS StocktakeID, s.StockTakeNo AS StocktakeNo, s.StockTakeTypeID AS StocktakeTypeID, s.LocationID,
         fn_Bit(s.ConfirmedDateTime IS NULL) AS IsUnconfirmed,
         CONCAT('Stocktake ', s.StockTakeNo, ' - ', t.StocktakeTypeName, ' - ', l.LocationName,
                IF(s.ConfirmedDateTime IS NULL, ' (unconfirmed)', CONCAT(' (confirmed ', DATE_FORMAT(s.ConfirmedDateTime, '%d/%m/%Y'), ')'))) AS StocktakeSubTitle,
         fn_Int((SELECT COUNT(*) FROM StocktakeItem i WHERE i.StockTakeID = s.StockTakeID AND i.ActualItemQty IS NOT NULL)) AS StocktakeItemCount,
         fn_Int((SELECT COUNT(*) FROM StocktakeItem i WHERE i.StockTakeID = s.StockTakeID)) AS StocktakeItemTotalCount
  FROM StockTake s
  JOIN StocktakeType t ON t.StocktakeTypeID = s.StockTakeTypeID
  JOIN Location l ON l.LocationID = s.LocationID
  WHERE (StocktakeID IS NULL OR s.StockTakeID = StocktakeID);
END//

CREATE PROCEDURE usp_GetStockTake_List(IN DateFrom DATE, IN DateTo DATE, IN IsUnconfirmed TINYINT(1), IN LocationID INT)
BEGIN
  SELECT s.StockTakeID AS StocktakeID, s.StockTakeNo AS StocktakeNo, s.LocationID, t.StocktakeTypeName, s.AddedDateTime, s.ConfirmedDateTime,
         fn_Bit(s.ConfirmedDateTime IS NULL) AS IsUnconfirmed, fn_Int(IF(s.ConfirmedDateTime IS NULL, 2, 1)) AS TrafficLightID,
         au.DisplayName AS AddedByUserDisplayName, cu.DisplayName AS ConfirmedByUserDisplayName
  FROM StockTake s
  JOIN StocktakeType t ON t.StocktakeTypeID = s.StockTakeTypeID
  LEFT JOIN DBUser au ON au.DBUserID = s.AddedByUID
  LEFT JOIN DBUser cu ON cu.DBUserID = s.ConfirmedByUID
  WHERE (DateFrom IS NULL OR s.AddedDateTime >= DateFrom) AND (DateTo IS NULL OR s.AddedDateTime < DateTo + INTERVAL 1 DAY)
    AND (COALESCE(IsUnconfirmed, 0) = 0 OR s.ConfirmedDateTime IS NULL) AND (LocationID IS NULL OR s.LocationID = LocationID)
  ORDER BY s.StockTakeNo DESC;
END//

-- A new full stocktake lists everything in stock at the depot, with the quantity expected.
CREATE PROCEDURE usp_SaveStockTake(IN LocationID INT, INOUT StockTakeID INT, IN StockTakeTypeID INT)
BEGIN
  IF LocationID IS NULL OR NOT EXISTS (SELECT 1 FROM Location l WHERE l.LocationID = LocationID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Depot is required';
  END IF;
  IF StockTakeTypeID IS NULL OR NOT EXISTS (SELECT 1 FROM StocktakeType t WHERE t.StocktakeTypeID = StockTakeTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stocktake Type is required';
  END IF;
  IF COALESCE(StockTakeID, 0) = 0 THEN
    IF EXISTS (SELECT 1 FROM StockTake s WHERE s.LocationID = LocationID AND s.ConfirmedDateTime IS NULL) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Depot already has an unconfirmed Stocktake';
    END IF;
    INSERT INTO StockTake (StockTakeNo, StockTakeTypeID, LocationID, AddedByUID)
    VALUES ((SELECT COALESCE(MAX(s.StockTakeNo), 0) + 1 FROM StockTake s), StockTakeTypeID, LocationID, fn_CurrentDBUserID());
    SET StockTakeID = LAST_INSERT_ID();
    IF StockTakeTypeID = 1 THEN
      INSERT INTO StocktakeItem (StockTakeID, ProductID, ProductOptionID, StockLocationID, ExpectedItemQty)
      SELECT StockTakeID, c.ProductID, c.ProductOptionID, c.StockLocationID, c.StockQty
      FROM CurrentStock c JOIN StockLocation s ON s.StockLocationID = c.StockLocationID
      WHERE s.LocationID = LocationID AND c.StockQty <> 0;
    END IF;
  ELSE
    IF EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = StockTakeID AND s.ConfirmedDateTime IS NOT NULL) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stocktake has been confirmed and cannot be changed';
    END IF;
    IF EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = StockTakeID AND (s.LocationID <> LocationID OR s.StockTakeTypeID <> StockTakeTypeID))
       AND EXISTS (SELECT 1 FROM StocktakeItem i WHERE i.StockTakeID = StockTakeID AND i.ActualItemQty IS NOT NULL) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Depot and type cannot be changed once items have been counted';
    END IF;
    UPDATE StockTake s SET s.LocationID = LocationID, s.StockTakeTypeID = StockTakeTypeID WHERE s.StockTakeID = StockTakeID;
  END IF;
END//

CREATE PROCEDURE usp_DeleteStockTake(IN StockTakeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = StockTakeID AND s.ConfirmedDateTime IS NOT NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stocktake has been confirmed and cannot be deleted';
  END IF;
  DELETE FROM StockTake WHERE StockTake.StockTakeID = StockTakeID;
END//

CREATE PROCEDURE usp_GetStocktakeItem(IN CountByUID INT, IN IsNotAsPlanned TINYINT(1), IN IsNotEmptyLocation TINYINT(1), IN ProductID INT,
  IN ProductTypeID INT, IN StockLocationID INT, IN StocktakeID INT)
BEGIN
  SELECT i.StockTakeItemID AS StocktakeItemID, i.StockTakeID AS StocktakeID, i.ProductID, i.ProductOptionID, p.ProductTypeID,
         i.StockLocationID, i.ExpectedItemQty, i.ActualItemQty, CAST(COALESCE(i.ActualItemQty, 0) - i.ExpectedItemQty AS DECIMAL(18,4)) AS ItemQtyDifference,
         fn_Bit(NOT (i.ActualItemQty <=> i.ExpectedItemQty)) AS IsNotAsPlanned,
         fn_Bit(i.ExpectedItemQty <> 0 OR COALESCE(i.ActualItemQty, 0) <> 0) AS IsNotEmptyLocation,
         i.CountByUID, i.CountDateTime, u.DisplayName AS CountByUserDisplayName,
         fn_Int(CASE WHEN i.ActualItemQty IS NULL THEN 7 WHEN i.ActualItemQty = i.ExpectedItemQty THEN 1 ELSE 3 END) AS TrafficLightID
  FROM StocktakeItem i
  JOIN Product p ON p.ProductID = i.ProductID
  LEFT JOIN DBUser u ON u.DBUserID = i.CountByUID
  WHERE (CountByUID IS NULL OR i.CountByUID = CountByUID)
    AND (COALESCE(IsNotAsPlanned, 0) = 0 OR NOT (i.ActualItemQty <=> i.ExpectedItemQty))
    AND (COALESCE(IsNotEmptyLocation, 0) = 0 OR i.ExpectedItemQty <> 0 OR COALESCE(i.ActualItemQty, 0) <> 0)
    AND (ProductID IS NULL OR i.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
    AND (StockLocationID IS NULL OR i.StockLocationID = StockLocationID) AND (StocktakeID IS NULL OR i.StockTakeID = StocktakeID)
  ORDER BY p.ProductName, i.StockLocationID;
END//

CREATE PROCEDURE usp_GetStocktakeItem_Totals(IN IsNotAsPlanned TINYINT(1), IN IsNotEmptyLocation TINYINT(1), IN ProductID INT, IN ProductTypeID INT,
  IN StocktakeID INT)
BEGIN
  SELECT x.*, CAST(x.ActualItemQty * x.ItemCostPrice AS DECIMAL(19,4)) AS LineCostPrice,
         CAST(x.ItemQtyDifference * x.ItemCostPrice AS DECIMAL(19,4)) AS CostPriceDifference,
         fn_Bit(x.ItemQtyDifference <> 0) AS IsNotAsPlanned, fn_Bit(x.ExpectedItemQty <> 0 OR x.ActualItemQty <> 0) AS IsNotEmptyLocation,
         fn_Int(IF(x.ItemQtyDifference = 0, 1, 3)) AS TrafficLightID
  FROM (
    SELECT i.StockTakeID AS StocktakeID, i.ProductID, p.ProductName, po.ProductOptionName, p.ProductTypeID,
           CAST(SUM(i.ExpectedItemQty) AS DECIMAL(18,4)) AS ExpectedItemQty, CAST(SUM(COALESCE(i.ActualItemQty, 0)) AS DECIMAL(18,4)) AS ActualItemQty,
           CAST(SUM(COALESCE(i.ActualItemQty, 0) - i.ExpectedItemQty) AS DECIMAL(18,4)) AS ItemQtyDifference,
           COALESCE(fn_StockItemCostPrice(i.ProductID), 0) AS ItemCostPrice
    FROM StocktakeItem i
    JOIN Product p ON p.ProductID = i.ProductID
    LEFT JOIN ProductOption po ON po.ProductOptionID = i.ProductOptionID
    WHERE (ProductID IS NULL OR i.ProductID = ProductID) AND (ProductTypeID IS NULL OR p.ProductTypeID = ProductTypeID)
      AND (StocktakeID IS NULL OR i.StockTakeID = StocktakeID)
    GROUP BY i.StockTakeID, i.ProductID, i.ProductOptionID
  ) x
  WHERE (COALESCE(IsNotAsPlanned, 0) = 0 OR x.ItemQtyDifference <> 0)
    AND (COALESCE(IsNotEmptyLocation, 0) = 0 OR x.ExpectedItemQty <> 0 OR x.ActualItemQty <> 0)
  ORDER BY x.ProductName, x.ProductOptionName;
END//

-- Records a count. Without an item id the product / option / stock location's item is counted,
-- or added (expecting the stock there now) when the stocktake does not list it.
CREATE PROCEDURE usp_SaveStocktakeItem(IN ActualItemQty DECIMAL(18,4), IN ProductID INT, IN ProductOptionID INT, IN StockLocationID INT,
  IN StockTakeID INT, INOUT StockTakeItemID INT)
BEGIN
  DECLARE vTake INT DEFAULT COALESCE(StockTakeID, (SELECT i.StockTakeID FROM StocktakeItem i WHERE i.StockTakeItemID = StockTakeItemID));
  IF vTake IS NULL OR NOT EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = vTake) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stocktake was not found';
  END IF;
  IF EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = vTake AND s.ConfirmedDateTime IS NOT NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stocktake has been confirmed and cannot be changed';
  END IF;
  IF ActualItemQty < 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The counted quantity cannot be negative';
  END IF;
  IF COALESCE(StockTakeItemID, 0) = 0 THEN
    CALL usp_StockCheckItem(ProductID, ProductOptionID, StockLocationID);
    IF NOT EXISTS (SELECT 1 FROM StockLocation sl JOIN StockTake s ON s.LocationID = sl.LocationID
                   WHERE sl.StockLocationID = StockLocationID AND s.StockTakeID = vTake) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stock Location is not at the Depot of this Stocktake';
    END IF;
    SET StockTakeItemID = (SELECT i.StockTakeItemID FROM StocktakeItem i WHERE i.StockTakeID = vTake AND i.ProductID = ProductID
                           AND i.ProductOptionID <=> ProductOptionID AND i.StockLocationID = StockLocationID LIMIT 1);
    IF StockTakeItemID IS NULL THEN
      INSERT INTO StocktakeItem (StockTakeID, ProductID, ProductOptionID, StockLocationID, ExpectedItemQty)
      VALUES (vTake, ProductID, ProductOptionID, StockLocationID, fn_StockQty(ProductID, ProductOptionID, StockLocationID));
      SET StockTakeItemID = LAST_INSERT_ID();
    END IF;
  END IF;
  UPDATE StocktakeItem i SET i.ActualItemQty = ActualItemQty, i.CountByUID = IF(ActualItemQty IS NULL, NULL, fn_CurrentDBUserID()),
         i.CountDateTime = IF(ActualItemQty IS NULL, NULL, NOW())
  WHERE i.StockTakeItemID = StockTakeItemID;
END//

-- Confirms a stocktake: every item must be counted; each item gets a Stocktake Count movement
-- (the counted quantity, superseding the earlier movements) and, where the count differs, a
-- Stocktake Correction movement recording the difference.
CREATE PROCEDURE usp_ProcessStockTake_Confirm(IN StockTakeID INT)
BEGIN
  DECLARE vNow DATETIME DEFAULT NOW();
  IF NOT EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = StockTakeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Stocktake was not found';
  END IF;
  IF EXISTS (SELECT 1 FROM StockTake s WHERE s.StockTakeID = StockTakeID AND s.ConfirmedDateTime IS NOT NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stocktake has already been confirmed';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM StocktakeItem i WHERE i.StockTakeID = StockTakeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Stocktake has no items';
  END IF;
  IF EXISTS (SELECT 1 FROM StocktakeItem i WHERE i.StockTakeID = StockTakeID AND i.ActualItemQty IS NULL) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Every item must be counted before the Stocktake can be confirmed';
  END IF;
  INSERT INTO Movement (MovementTypeID, MovementDateTime, ProductID, ProductOptionID, StockLocationID, ItemQty, Notes, StockTakeID, IsCurrent, AddedByUID)
  SELECT 4, vNow, i.ProductID, i.ProductOptionID, i.StockLocationID,
         i.ActualItemQty - fn_StockQty(i.ProductID, i.ProductOptionID, i.StockLocationID), NULL, StockTakeID, 0, fn_CurrentDBUserID()
  FROM StocktakeItem i
  WHERE i.StockTakeID = StockTakeID AND i.ActualItemQty <> fn_StockQty(i.ProductID, i.ProductOptionID, i.StockLocationID);
  INSERT INTO Movement (MovementTypeID, MovementDateTime, ProductID, ProductOptionID, StockLocationID, ItemQty, Notes, StockTakeID, IsCurrent, AddedByUID)
  SELECT 3, vNow, i.ProductID, i.ProductOptionID, i.StockLocationID, i.ActualItemQty, NULL, StockTakeID, 1, fn_CurrentDBUserID()
  FROM StocktakeItem i WHERE i.StockTakeID = StockTakeID;
  UPDATE StockTake s SET s.ConfirmedDateTime = vNow, s.ConfirmedByUID = fn_CurrentDBUserID() WHERE s.StockTakeID = StockTakeID;
  CALL usp_ProcessMovement_CalcIsCurrent(StockTakeID);
  CALL usp_ProcessMovement_PopulateCurrentStock((SELECT s.LocationID FROM StockTake s WHERE s.StockTakeID = StockTakeID), NULL, NULL, NULL, 0);
END//

DELIMITER ;
