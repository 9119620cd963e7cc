-- Seed rows of the products-purchasing domain, with the IDs of the enums in Constants/Enums.vb
-- (negative IDs are the "all ..." choices of list filters).
INSERT INTO OrderStatus (OrderStatusID, OrderStatusName, SortOrder) VALUES
  (-2, 'All Not Complete', 1), (-1, 'All Except Cancelled', 2), (1, 'Open', 3), (11, 'Pending', 4),
  (4, 'Confirmed', 5), (12, 'Sent', 6), (5, 'Partially Delivered', 7), (6, 'Delivered', 8),
  (7, 'Over Delivered', 9), (10, 'Complete', 10), (8, 'Cancelled', 11);

INSERT INTO DeliveryStatus (DeliveryStatusID, DeliveryStatusName) VALUES
  (1, 'Undelivered'), (2, 'Delivered'), (3, 'Pending'), (4, 'Partially Delivered'), (5, 'Over Delivered');

INSERT INTO CreditType (CreditTypeID, CreditTypeName) VALUES
  (1, 'Other'), (2, 'Rejected'), (3, 'Stock Return'), (4, 'Non Delivery'), (5, 'Not Stock Related'),
  (6, 'Price Correction'), (7, 'Faulty');

-- The product type the program treats as a product selection (a kit of other products).
INSERT INTO ProductType (ProductTypeID, ProductTypeName, HasProductOption, IsActive) VALUES
  (3, 'Product Selection', 0, 1);
