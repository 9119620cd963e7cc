-- Stock-lookups seed: reference rows the enums of Constants/Enums.vb name, and one depot with one
-- stock location so that stock can be added from the start.

INSERT INTO MovementType (MovementTypeID, MovementTypeName) VALUES
  (3, 'Stocktake Count'), (4, 'Stocktake Correction'), (5, 'Stock Correction'), (7, 'Stock Move In'), (8, 'Stock Move Out'),
  (9, 'Stock Scrap'), (10, 'Production List'), (11, 'Stock Delivery'), (13, 'Stock Added'), (14, 'Faulty Stock Delivery'),
  (18, 'Purchase Stock Return');

INSERT INTO StocktakeType (StocktakeTypeID, StocktakeTypeName) VALUES (1, 'Full'), (2, 'Partial');

INSERT INTO StockAllocationType (StockAllocationTypeID, StockAllocationTypeName) VALUES
  (1, 'Stock Order'), (2, 'Stock Delivery'), (3, 'Stock Reconciliation'), (4, 'Stock Correction'), (5, 'Non Delivery'),
  (6, 'Production'), (7, 'Stock Transfer'), (8, 'BOM Correction'), (9, 'BOM Stock Correction');

INSERT INTO VATType (VATTypeID, VATTypeName, IsActive, SortOrder) VALUES (1, 'Standard', 1, 1), (2, 'Zero', 1, 2);
INSERT INTO VATRate (VATTypeID, VATRate, DateFrom, DateTo) VALUES (1, 0.2000, '2011-01-04', NULL), (2, 0.0000, '2000-01-01', NULL);

INSERT INTO Location (LocationID, LocationName, IsActive, PhoneNo) VALUES (1, 'ZALRONOR Depot', 1, NULL);
INSERT INTO StockLocation (StockLocationID, LocationID, StockLocationName, IsActive) VALUES (1, 1, 'Main Stores', 1);
UPDATE Location SET DefaultStockLocationID = 1 WHERE LocationID = 1;
