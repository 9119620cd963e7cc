-- Seed rows of the sales-jobs domain: the statuses and types its screens pick from, with the
-- IDs of the enums in Constants/Enums.vb (negative IDs are the "all ..." choices of list filters).
INSERT INTO QuoteStatus (QuoteStatusID, QuoteStatusName) VALUES
  (-1, 'Open'), (1, 'New'), (2, 'Sent'), (3, 'Accepted'), (4, 'Rejected'), (5, 'Cancelled');

INSERT INTO JobStatus (JobStatusID, JobStatusName) VALUES
  (-1, 'All Open'), (1, 'Not Started'), (2, 'In Progress'), (3, 'Complete'), (4, 'Cancelled'),
  (5, 'Parts Picked'), (6, 'Next Job Batch');

INSERT INTO ProductionListType (ProductionListTypeID, ProductionListTypeName) VALUES
  (1, 'Pick To Production'), (2, 'Return to Stock');

INSERT INTO ProductionListStatus (ProductionListStatusID, ProductionListStatusName) VALUES
  (1, 'Open'), (2, 'Confirmed');

INSERT INTO CostType (CostTypeID, CostTypeName) VALUES
  (1, 'Stock'), (2, 'Labour'), (3, 'Delivery');

INSERT INTO ActionPriority (ActionPriorityID, ActionPriorityName) VALUES
  (1, 'Very High'), (2, 'High'), (3, 'Medium'), (4, 'Low'), (5, 'Very Low');

-- DaysAhead: actions due up to this many days from today (NULL: all).
INSERT INTO ActionFilter (ActionFilterID, ActionFilterName, DaysAhead) VALUES
  (1, 'Today', 0), (2, 'Next 7 Days', 7), (3, 'Next 30 Days', 30), (4, 'All', NULL);

INSERT INTO CommType (CommTypeID, CommTypeName) VALUES
  (1, 'Email Only'), (2, 'Print Only'), (3, 'Email and Print');
