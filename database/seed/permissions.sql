-- Administrator: DBUser "admin", MariaDB login ZALRONOR_admin (password Zalronor-Admin-2026),
-- role Admin with full access to every security group.
-- Log in with user name ZALRONOR_admin (the login is <AppNamespace>_<UserName>).

INSERT INTO DBMenuSection (MenuSectionID, MenuSectionName, SortOrder) VALUES
  (60, 'Main Menu', 1), (78, 'Stock Management', 2), (63, 'Data Admin', 3), (61, 'Security', 4), (62, 'Tools', 5), (109, 'Help', 6);

INSERT INTO DBSecurityGroup (SecurityGroupID, SecurityGroupName, AdminName, MenuSectionID, SortOrder, IsSystem) VALUES
  (281, 'Admin', 'Admin', 61, 1, 0),
  (282, 'System', 'System', 62, 2, 1),
  (283, 'Universal Full Access', 'UniversalFullAccess', 109, 3, 1),
  (284, 'Universal Read Only', 'UniversalReadOnly', 109, 4, 1),
  (285, 'Bill of Materials', 'BillOfMaterials', 60, 10, 0),
  (286, 'Clients', 'Clients', 60, 11, 0),
  (287, 'Job Cancel', 'JobCancel', 60, 12, 0),
  (288, 'Job Costs', 'JobCosts', 60, 13, 0),
  (289, 'Job Invoiced', 'JobInvoiced', 60, 14, 0),
  (290, 'Job Next', 'JobNext', 60, 15, 0),
  (291, 'Jobs', 'Jobs', 60, 16, 0),
  (292, 'Production List', 'ProductionList', 60, 17, 0),
  (293, 'Quotes', 'Quotes', 60, 18, 0),
  (294, 'Timesheets', 'Timesheets', 60, 19, 0),
  (295, 'Product Prices', 'ProductPrices', 78, 20, 0),
  (296, 'Products', 'Products', 78, 21, 0),
  (297, 'Purchasing', 'Purchasing', 78, 22, 0),
  (298, 'Stock', 'Stock', 78, 23, 0),
  (299, 'Stock Allocation', 'StockAllocation', 78, 24, 0),
  (300, 'Stock Value', 'StockValue', 78, 25, 0),
  (301, 'Stocktakes', 'Stocktakes', 78, 26, 0),
  (302, 'Suppliers', 'Suppliers', 78, 27, 0),
  (303, 'Team Role', 'TeamRole', 63, 30, 0);

INSERT INTO PermissionType (PermissionTypeID, PermissionTypeName, AdminName) VALUES
  (1, 'Full Access', 'FullAccess'), (2, 'Read Only', 'ReadOnly'), (3, 'Access Denied', 'AccessDenied');

INSERT INTO TwoFactorType (TwoFactorTypeID, TwoFactorTypeName) VALUES (1, 'Email'), (2, 'Authenticator App');

INSERT INTO DBUserRole (UserRoleID, UserRoleName, SQLRoleName, AdminName, IsSystem, IsAdmin) VALUES
  (1, 'Admin', 'ZALRONOR_Admin', 'Admin', 0, 1),
  (2, 'System', 'ZALRONOR_System', 'System', 1, 0);

CALL usp_Permissions_ProcessDBUserRoleSecurity_Refresh();

INSERT INTO DBUser (DBUserID, UserName, DisplayName, EmailAddress, IsActive, UserInitials, UserRoleID, IsVerified, IsWindowsUser)
VALUES (1, 'admin', 'Administrator', 'admin@localhost', 1, 'ADM', 1, 1, 1);
UPDATE DBUser SET PasswordHash = fn_PasswordHash(DBUserID, 'Zalronor-Admin-2026'), PasswordChangedDateTime = NOW() WHERE DBUserID = 1;

CREATE ROLE IF NOT EXISTS ZALRONOR_Admin;
CREATE ROLE IF NOT EXISTS ZALRONOR_System;
CREATE USER IF NOT EXISTS 'ZALRONOR_admin'@'%' IDENTIFIED BY 'Zalronor-Admin-2026';
ALTER USER 'ZALRONOR_admin'@'%' IDENTIFIED BY 'Zalronor-Admin-2026';
-- Grants on the database being loaded (ZALRONOR unless load.sh is given another name).
SET @grant = CONCAT('GRANT EXECUTE, SELECT, INSERT, UPDATE, DELETE, SHOW VIEW ON `', DATABASE(), '`.* TO ');
SET @sql = CONCAT(@grant, 'ZALRONOR_Admin'); PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
SET @sql = CONCAT(@grant, 'ZALRONOR_System'); PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
SET @sql = CONCAT(@grant, '''ZALRONOR_admin''@''%'''); PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
GRANT ZALRONOR_Admin TO 'ZALRONOR_admin'@'%';
SET DEFAULT ROLE ZALRONOR_Admin FOR 'ZALRONOR_admin'@'%';

-- The administrator also manages the SQL logins, users and roles (the security refresh job and the
-- user screens), as SQL Server's securityadmin and db_owner.
GRANT CREATE USER ON *.* TO 'ZALRONOR_admin'@'%';
GRANT SELECT ON mysql.global_priv TO 'ZALRONOR_admin'@'%';
GRANT SELECT ON mysql.db TO 'ZALRONOR_admin'@'%';
SET @sql = CONCAT('GRANT ALL PRIVILEGES ON `', DATABASE(), '`.* TO ''ZALRONOR_admin''@''%'' WITH GRANT OPTION');
PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
