-- Permissions domain procedures. The procedures run as their definer; the signed-in user is the
-- MariaDB login of the session (USER()), named <AppNamespace>_<UserName>.
DELIMITER //

CREATE FUNCTION fn_LoginName() RETURNS VARCHAR(200) NOT DETERMINISTIC
RETURN SUBSTRING_INDEX(USER(), '@', 1)//

CREATE FUNCTION fn_AppNamespace() RETURNS VARCHAR(50) NOT DETERMINISTIC READS SQL DATA
RETURN COALESCE((SELECT AppNamespace FROM Config ORDER BY ConfigID LIMIT 1), 'ZALRONOR')//

CREATE FUNCTION fn_CurrentDBUserID() RETURNS INT NOT DETERMINISTIC READS SQL DATA
RETURN (SELECT DBUserID FROM DBUser
        WHERE CONCAT(fn_AppNamespace(), '_', UserName) = fn_LoginName() OR UserName = fn_LoginName()
        ORDER BY DBUserID LIMIT 1)//

-- 1 when the MariaDB account (any host) exists.
CREATE FUNCTION fn_SQLUserExists(LoginName VARCHAR(200)) RETURNS TINYINT(1) NOT DETERMINISTIC READS SQL DATA
RETURN EXISTS (SELECT 1 FROM mysql.user WHERE User = LoginName AND is_role = 'N')//

CREATE FUNCTION fn_SQLRoleExists(RoleName VARCHAR(200)) RETURNS TINYINT(1) NOT DETERMINISTIC READS SQL DATA
RETURN EXISTS (SELECT 1 FROM mysql.user WHERE User = RoleName AND is_role = 'Y')//

CREATE FUNCTION fn_PasswordHash(DBUserID INT, UserPassword VARCHAR(200)) RETURNS VARCHAR(64) DETERMINISTIC
RETURN SHA2(CONCAT(DBUserID, ':', UserPassword), 256)//

CREATE FUNCTION fn_RandomCode(Length INT) RETURNS VARCHAR(20) NOT DETERMINISTIC
RETURN LPAD(FLOOR(RAND() * POW(10, Length)), Length, '0')//

CREATE FUNCTION fn_RandomBase32(Length INT) RETURNS VARCHAR(100) NOT DETERMINISTIC
BEGIN
  DECLARE vKey VARCHAR(100) DEFAULT '';
  WHILE CHAR_LENGTH(vKey) < Length DO
    SET vKey = CONCAT(vKey, SUBSTRING('ABCDEFGHIJKLMNOPQRSTUVWXYZ234567', FLOOR(RAND() * 32) + 1, 1));
  END WHILE;
  RETURN vKey;
END//

-- The 6-digit time-based code (RFC 6238: HMAC-SHA1, 30-second steps) of a base32 secret at a step.
CREATE FUNCTION fn_TotpCode(SecretKey VARCHAR(100), Step BIGINT) RETURNS CHAR(6) DETERMINISTIC
BEGIN
  DECLARE vBits VARCHAR(800) DEFAULT '';
  DECLARE vKey, vInner, vOuter, vHash VARBINARY(64) DEFAULT '';
  DECLARE i, vOffset INT DEFAULT 1;
  WHILE i <= CHAR_LENGTH(SecretKey) DO
    SET vBits = CONCAT(vBits, LPAD(BIN(LOCATE(SUBSTRING(SecretKey, i, 1), 'ABCDEFGHIJKLMNOPQRSTUVWXYZ234567') - 1), 5, '0'));
    SET i = i + 1;
  END WHILE;
  SET i = 1;
  WHILE i + 7 <= CHAR_LENGTH(vBits) DO
    SET vKey = CONCAT(vKey, UNHEX(LPAD(CONV(SUBSTRING(vBits, i, 8), 2, 16), 2, '0')));
    SET i = i + 8;
  END WHILE;
  SET vKey = RPAD(vKey, 64, UNHEX('00')), i = 1;
  WHILE i <= 64 DO
    SET vInner = CONCAT(vInner, UNHEX(LPAD(HEX(ASCII(SUBSTRING(vKey, i, 1)) ^ 54), 2, '0'))),
        vOuter = CONCAT(vOuter, UNHEX(LPAD(HEX(ASCII(SUBSTRING(vKey, i, 1)) ^ 92), 2, '0')));
    SET i = i + 1;
  END WHILE;
  SET vHash = UNHEX(SHA1(CONCAT(vOuter, UNHEX(SHA1(CONCAT(vInner, UNHEX(LPAD(HEX(Step), 16, '0'))))))));
  SET vOffset = (ASCII(SUBSTRING(vHash, 20, 1)) & 15) + 1;
  RETURN LPAD((CONV(HEX(SUBSTRING(vHash, vOffset, 4)), 16, 10) & 2147483647) % 1000000, 6, '0');
END//

-- 1 when the code is the secret's code of this 30-second step or of the one either side.
CREATE FUNCTION fn_TotpMatches(SecretKey VARCHAR(100), Code VARCHAR(20)) RETURNS TINYINT(1) NOT DETERMINISTIC
RETURN SecretKey IS NOT NULL AND Code IS NOT NULL
   AND Code IN (fn_TotpCode(SecretKey, FLOOR(UNIX_TIMESTAMP() / 30) - 1), fn_TotpCode(SecretKey, FLOOR(UNIX_TIMESTAMP() / 30)),
                fn_TotpCode(SecretKey, FLOOR(UNIX_TIMESTAMP() / 30) + 1))//

-- Creates the missing role-security rows for every role and group and keeps the groups that are
-- not user-defined in line (Universal Full Access: full, Universal Read Only: read only,
-- System: full for the admin and system roles only).
CREATE PROCEDURE usp_Permissions_ProcessDBUserRoleSecurity_Refresh()
BEGIN
  INSERT INTO DBUserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID, UpdatedDateTime, UpdatedByUserName)
  SELECT r.UserRoleID, g.SecurityGroupID, CASE WHEN r.IsAdmin = 1 THEN 1 ELSE 3 END, NOW(), fn_LoginName()
  FROM DBUserRole r CROSS JOIN DBSecurityGroup g
  WHERE NOT EXISTS (SELECT 1 FROM DBUserRoleSecurity s WHERE s.UserRoleID = r.UserRoleID AND s.SecurityGroupID = g.SecurityGroupID);

  UPDATE DBUserRoleSecurity s
  JOIN DBUserRole r ON r.UserRoleID = s.UserRoleID
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  SET s.PermissionTypeID = CASE
        WHEN g.SecurityGroupID = 283 THEN 1
        WHEN g.SecurityGroupID = 284 THEN 2
        WHEN g.SecurityGroupID = 282 THEN IF(r.IsAdmin = 1 OR r.IsSystem = 1, 1, 3)
        ELSE 1 END
  WHERE g.IsSystem = 1 OR r.IsAdmin = 1;
END//

CREATE PROCEDURE usp_Permissions_GetDBMenuSection()
BEGIN
  SELECT MenuSectionID, MenuSectionName, SortOrder FROM DBMenuSection ORDER BY SortOrder, MenuSectionName;
END//

CREATE PROCEDURE usp_Permissions_GetDBSecurityGroup(IN IsUserDefined TINYINT(1))
BEGIN
  SELECT g.SecurityGroupID, g.SecurityGroupName, g.AdminName, g.MenuSectionID, m.MenuSectionName, g.SortOrder,
         fn_Bit(g.IsSystem = 0) AS IsUserDefined, g.IsSystem,
         fn_Bit(g.SecurityGroupID = 283) AS IsUniversalFullAccess,
         fn_Bit(g.SecurityGroupID = 284) AS IsUniversalReadOnly
  FROM DBSecurityGroup g LEFT JOIN DBMenuSection m ON m.MenuSectionID = g.MenuSectionID
  WHERE (COALESCE(IsUserDefined, 0) = 0 OR g.IsSystem = 0)
  ORDER BY g.SecurityGroupName;
END//

CREATE PROCEDURE usp_Permissions_GetPermissionType(IN IsNotReadOnly TINYINT(1), IN PermissionTypeID INT)
BEGIN
  SELECT p.PermissionTypeID, p.PermissionTypeName, p.AdminName,
         fn_Bit(p.PermissionTypeID <> 2) AS IsNotReadOnly, fn_Bit(p.PermissionTypeID <> 3) AS IsNotAccessDenied,
         fn_Bit(p.PermissionTypeID = 3) AS IsAccessDenied, fn_Bit(p.PermissionTypeID = 1) AS IsFullAccess,
         fn_Bit(p.PermissionTypeID = 2) AS IsReadOnly
  FROM PermissionType p
  WHERE (COALESCE(IsNotReadOnly, 0) = 0 OR p.PermissionTypeID <> 2)
    AND (PermissionTypeID IS NULL OR p.PermissionTypeID = PermissionTypeID)
  ORDER BY p.PermissionTypeID;
END//

CREATE PROCEDURE usp_Permissions_GetTwoFactorType()
BEGIN
  SELECT TwoFactorTypeID, TwoFactorTypeName FROM TwoFactorType ORDER BY TwoFactorTypeID;
END//

CREATE PROCEDURE usp_Permissions_GetDBUserRole(IN IsNotSQLRole TINYINT(1), IN IsNotSystem TINYINT(1), IN IsUserDefined TINYINT(1))
BEGIN
  SELECT r.UserRoleID, r.UserRoleName, r.SQLRoleName, r.AdminName, r.IsAdmin, r.IsSystem,
         fn_Bit(r.IsSystem = 0) AS IsNotSystem, fn_Bit(r.IsSystem = 0 AND r.IsAdmin = 0) AS IsUserDefined,
         fn_Bit(r.SQLRoleName IS NOT NULL AND fn_SQLRoleExists(r.SQLRoleName) = 0) AS IsNotSQLRole,
         r.IsWebUser, r.IsWindowsUser, r.IsWebServiceUser
  FROM DBUserRole r
  WHERE (COALESCE(IsNotSQLRole, 0) = 0 OR (r.SQLRoleName IS NOT NULL AND fn_SQLRoleExists(r.SQLRoleName) = 0))
    AND (COALESCE(IsNotSystem, 0) = 0 OR r.IsSystem = 0)
    AND (COALESCE(IsUserDefined, 0) = 0 OR (r.IsSystem = 0 AND r.IsAdmin = 0))
  ORDER BY r.UserRoleName;
END//

CREATE PROCEDURE usp_Permissions_SaveDBUserRole(INOUT UserRoleID INT, IN UserRoleName VARCHAR(100))
BEGIN
  DECLARE vName VARCHAR(100) DEFAULT TRIM(UserRoleName);
  IF vName IS NULL OR vName = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User Role Name is required';
  END IF;
  IF EXISTS (SELECT 1 FROM DBUserRole r WHERE r.UserRoleName = vName AND r.UserRoleID <> COALESCE(UserRoleID, 0)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A User Role with this name already exists';
  END IF;
  IF COALESCE(UserRoleID, 0) = 0 THEN
    INSERT INTO DBUserRole (UserRoleName, SQLRoleName, AdminName)
    VALUES (vName, CONCAT(fn_AppNamespace(), '_', REPLACE(vName, ' ', '')), REPLACE(vName, ' ', ''));
    SET UserRoleID = LAST_INSERT_ID();
    CALL usp_Permissions_ProcessDBUserRoleSecurity_Refresh();
  ELSE
    IF EXISTS (SELECT 1 FROM DBUserRole r WHERE r.UserRoleID = UserRoleID AND (r.IsSystem = 1 OR r.IsAdmin = 1)) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This User Role is built in and cannot be changed';
    END IF;
    UPDATE DBUserRole r SET r.UserRoleName = vName WHERE r.UserRoleID = UserRoleID;
  END IF;
END//

CREATE PROCEDURE usp_Permissions_DeleteDBUserRole(IN UserRoleID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM DBUserRole r WHERE r.UserRoleID = UserRoleID AND (r.IsSystem = 1 OR r.IsAdmin = 1)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This User Role is built in and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM DBUser u WHERE u.UserRoleID = UserRoleID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This User Role is assigned to one or more Users and cannot be deleted';
  END IF;
  DELETE FROM DBUserRole WHERE DBUserRole.UserRoleID = UserRoleID;
END//

CREATE PROCEDURE usp_Permissions_GetDBUserRole_MissingSQLRole()
BEGIN
  SELECT r.UserRoleID, r.SQLRoleName FROM DBUserRole r
  WHERE r.SQLRoleName IS NOT NULL AND fn_SQLRoleExists(r.SQLRoleName) = 0
  ORDER BY r.SQLRoleName;
END//

CREATE PROCEDURE usp_Permissions_GetDBUserRoleSecurity(IN UserRoleSecurityID INT)
BEGIN
  SELECT s.UserRoleSecurityID, s.PermissionTypeID, g.SecurityGroupName, r.UserRoleName
  FROM DBUserRoleSecurity s
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  JOIN DBUserRole r ON r.UserRoleID = s.UserRoleID
  WHERE (UserRoleSecurityID IS NULL OR s.UserRoleSecurityID = UserRoleSecurityID);
END//

CREATE PROCEDURE usp_Permissions_GetDBUserRoleSecurity_List(IN IsUserDefined TINYINT(1), IN SecurityGroupID INT, IN UserRoleID INT)
BEGIN
  SELECT s.UserRoleSecurityID, s.UserRoleID, r.UserRoleName, s.SecurityGroupID, g.SecurityGroupName,
         p.PermissionTypeName, fn_Bit(g.IsSystem = 0 AND r.IsSystem = 0 AND r.IsAdmin = 0) AS IsUserDefined,
         CONCAT_WS(' ', DATE_FORMAT(s.UpdatedDateTime, '%d/%m/%Y %H:%i'), s.UpdatedByUserName) AS LastUpdatedText
  FROM DBUserRoleSecurity s
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  JOIN DBUserRole r ON r.UserRoleID = s.UserRoleID
  JOIN PermissionType p ON p.PermissionTypeID = s.PermissionTypeID
  WHERE (COALESCE(IsUserDefined, 0) = 0 OR (g.IsSystem = 0 AND r.IsSystem = 0 AND r.IsAdmin = 0))
    AND (SecurityGroupID IS NULL OR s.SecurityGroupID = SecurityGroupID)
    AND (UserRoleID IS NULL OR s.UserRoleID = UserRoleID)
  ORDER BY r.UserRoleName, g.SecurityGroupName;
END//

CREATE PROCEDURE usp_Permissions_GetDBUserRoleSecurity_IsFullAccess(IN SecurityGroupID INT, IN UserRoleID INT)
BEGIN
  SELECT s.SecurityGroupID, s.UserRoleID FROM DBUserRoleSecurity s
  WHERE s.PermissionTypeID = 1
    AND (SecurityGroupID IS NULL OR s.SecurityGroupID = SecurityGroupID)
    AND (UserRoleID IS NULL OR s.UserRoleID = UserRoleID);
END//

CREATE PROCEDURE usp_Permissions_SaveDBUserRoleSecurity(IN PermissionTypeID INT, INOUT UserRoleSecurityID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM DBUserRoleSecurity s WHERE s.UserRoleSecurityID = UserRoleSecurityID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Role Permission was not found';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM PermissionType p WHERE p.PermissionTypeID = PermissionTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Permission Type is required';
  END IF;
  IF EXISTS (SELECT 1 FROM DBUserRoleSecurity s JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
             JOIN DBUserRole r ON r.UserRoleID = s.UserRoleID
             WHERE s.UserRoleSecurityID = UserRoleSecurityID AND (g.IsSystem = 1 OR r.IsSystem = 1 OR r.IsAdmin = 1)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Role Permission is built in and cannot be changed';
  END IF;
  UPDATE DBUserRoleSecurity s SET s.PermissionTypeID = PermissionTypeID, s.UpdatedDateTime = NOW(), s.UpdatedByUserName = fn_LoginName()
  WHERE s.UserRoleSecurityID = UserRoleSecurityID;
  UPDATE Config SET IsSecurityRefresh = 1;
END//

-- Permissions of a role (the signed-in user's role when none is given), one row per group.
CREATE PROCEDURE usp_Permissions_GetPermissions(IN UserRoleID INT)
BEGIN
  DECLARE vUserID INT DEFAULT fn_CurrentDBUserID();
  DECLARE vRoleID INT DEFAULT COALESCE(UserRoleID, (SELECT u.UserRoleID FROM DBUser u WHERE u.DBUserID = vUserID));
  SELECT u.DBUserID, u.UserName, r.UserRoleID, r.UserRoleName, r.AdminName AS UserRoleAdminName, r.SQLRoleName,
         g.SecurityGroupID, g.SecurityGroupName, p.PermissionTypeID, p.PermissionTypeName,
         fn_Bit(p.PermissionTypeID <> 3) AS IsNotAccessDenied
  FROM DBUserRole r
  JOIN DBUserRoleSecurity s ON s.UserRoleID = r.UserRoleID
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  JOIN PermissionType p ON p.PermissionTypeID = s.PermissionTypeID
  LEFT JOIN DBUser u ON u.DBUserID = vUserID AND u.UserRoleID = r.UserRoleID
  WHERE r.UserRoleID = vRoleID
  ORDER BY g.SecurityGroupName;
END//

CREATE PROCEDURE usp_Permissions_GetPermissions_Web(IN DBUserID INT, IN UserRoleID INT)
BEGIN
  SELECT u.DBUserID, u.UserName, r.UserRoleID, r.UserRoleName, r.AdminName AS UserRoleAdminName, r.SQLRoleName,
         g.SecurityGroupID, g.SecurityGroupName, p.PermissionTypeID, p.PermissionTypeName,
         fn_Bit(p.PermissionTypeID <> 3) AS IsNotAccessDenied
  FROM DBUser u
  JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
  JOIN DBUserRoleSecurity s ON s.UserRoleID = r.UserRoleID
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  JOIN PermissionType p ON p.PermissionTypeID = s.PermissionTypeID
  WHERE (DBUserID IS NULL OR u.DBUserID = DBUserID)
    AND (UserRoleID IS NULL OR u.UserRoleID = UserRoleID)
    AND u.IsActive = 1
  ORDER BY u.DBUserID, g.SecurityGroupName;
END//

CREATE PROCEDURE usp_Permissions_GetDBUserPermission(IN UserName VARCHAR(100))
BEGIN
  SELECT u.DBUserID, u.UserName, r.UserRoleID, r.UserRoleName, r.SQLRoleName,
         g.SecurityGroupID, g.SecurityGroupName, g.AdminName AS SecurityGroupAdminName,
         p.PermissionTypeID, p.PermissionTypeName, p.AdminName AS PermissionTypeAdminName,
         fn_Bit(p.PermissionTypeID = 1) AS IsFullAccess, fn_Bit(p.PermissionTypeID <> 3) AS IsNotAccessDenied,
         CAST(NULL AS CHAR(128)) AS ProcName
  FROM DBUser u
  JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
  JOIN DBUserRoleSecurity s ON s.UserRoleID = r.UserRoleID
  JOIN DBSecurityGroup g ON g.SecurityGroupID = s.SecurityGroupID
  JOIN PermissionType p ON p.PermissionTypeID = s.PermissionTypeID
  WHERE u.UserName = COALESCE(UserName, u.UserName)
     OR CONCAT(fn_AppNamespace(), '_', u.UserName) = UserName
  ORDER BY u.UserName, g.SecurityGroupName;
END//

-- Users -------------------------------------------------------------------------------------

CREATE PROCEDURE usp_Permissions_GetDBUser(IN DBUserID INT)
BEGIN
  SELECT u.DBUserID, u.DisplayName, u.EmailAddress, u.IsActive, u.OfficePhone, u.TeamRoleID, t.TeamRoleName,
         u.TemporaryPassword, u.UserInitials, u.UserName, u.UserRoleID, u.UserSignature,
         u.IsAutoCollapseFilterPanel, u.IsAutoCollapseLeftMenu, u.IsWebUser, u.IsPasswordResetRequired,
         u.IsTestSystemUser, CONCAT(fn_AppNamespace(), '_', u.UserName) AS CompositeUserName, u.IsWindowsUser,
         fn_Bit(0) AS HasChangeLog, u.IsVerified, u.TwoFactorSecretKey, u.HasTwoFactor
  FROM DBUser u LEFT JOIN TeamRole t ON t.TeamRoleID = u.TeamRoleID
  WHERE (DBUserID IS NULL OR u.DBUserID = DBUserID);
END//

CREATE PROCEDURE usp_Permissions_GetDBUser_List(IN DBSearchText VARCHAR(255), IN IsActive TINYINT(1), IN IsNotSystem TINYINT(1),
  IN UserRoleID INT, IN IsWindowsUser TINYINT(1), IN IsValid TINYINT(1))
BEGIN
  SELECT u.DBUserID, u.DisplayName, u.EmailAddress, u.IsActive, fn_Bit(u.IsSystem = 0) AS IsNotSystem, u.OfficePhone,
         u.UserInitials, u.UserName, u.UserRoleID, r.UserRoleName, u.IsVerified, u.IsWebUser, u.IsWindowsUser,
         fn_Int(CASE WHEN u.IsActive = 0 THEN 7 WHEN u.IsLocked = 1 THEN 3 WHEN u.IsPasswordResetRequired = 1 THEN 2 ELSE 1 END) AS TrafficLightID,
         t.TeamRoleName, fn_Bit(u.IsActive = 1 AND u.IsLocked = 0 AND u.UserRoleID IS NOT NULL) AS IsValid,
         u.IsPasswordResetRequired, fn_Bit(u.IsVerified = 0) AS IsNotVerified, u.HasTwoFactor,
         fn_Bit(u.IsActive = 1 AND u.IsLocked = 0 AND u.UserRoleID IS NOT NULL AND u.IsVerified = 1) AS IsValidAndVerified,
         fn_Bit(u.IsActive = 1 AND u.IsLocked = 0 AND u.UserRoleID IS NOT NULL AND u.IsVerified = 1 AND u.HasTwoFactor = 1) AS IsValidAndVerifiedAndHasTwoFactor
  FROM DBUser u
  LEFT JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
  LEFT JOIN TeamRole t ON t.TeamRoleID = u.TeamRoleID
  WHERE (DBSearchText IS NULL OR DBSearchText = ''
         OR u.UserName LIKE CONCAT('%', DBSearchText, '%') OR u.DisplayName LIKE CONCAT('%', DBSearchText, '%')
         OR u.EmailAddress LIKE CONCAT('%', DBSearchText, '%'))
    AND (COALESCE(IsActive, 0) = 0 OR u.IsActive = 1)
    AND (COALESCE(IsNotSystem, 0) = 0 OR u.IsSystem = 0)
    AND (UserRoleID IS NULL OR u.UserRoleID = UserRoleID)
    AND (COALESCE(IsWindowsUser, 0) = 0 OR u.IsWindowsUser = 1)
    AND (COALESCE(IsValid, 0) = 0 OR (u.IsActive = 1 AND u.IsLocked = 0 AND u.UserRoleID IS NOT NULL))
  ORDER BY u.DisplayName;
END//

CREATE PROCEDURE usp_Permissions_GetDBUser_ByUserName(IN CompositeUserName VARCHAR(200))
BEGIN
  DECLARE vName VARCHAR(200) DEFAULT COALESCE(CompositeUserName, fn_LoginName());
  SELECT CONCAT(fn_AppNamespace(), '_', u.UserName) AS CompositeUserName, u.DBUserID, u.DisplayName, u.EmailAddress,
         u.IsAutoCollapseFilterPanel, u.IsAutoCollapseLeftMenu, u.IsTemporaryPassword, u.UserName, u.UserRoleID,
         r.UserRoleName, u.IsSystem, u.IsVerified, u.IsWebUser, u.IsWindowsUser,
         CONCAT(u.UserName, ' (', r.UserRoleName, ')') AS SessionText, u.IsPasswordResetRequired,
         fn_Bit(u.IsActive = 1 AND u.IsLocked = 0 AND u.UserRoleID IS NOT NULL) AS IsValid, fn_Bit(0) AS HasChangeLog,
         u.IsAdminSignUp, u.TwoFactorLoginDateTime, u.TwoFactorSecretKey, u.HasTwoFactor,
         -- the trusted device, while its trust lasts (Config.TwoFactorExpiryDays)
         IF(u.TwoFactorLoginDateTime >= NOW() - INTERVAL COALESCE((SELECT c.TwoFactorExpiryDays FROM Config c ORDER BY c.ConfigID LIMIT 1), 36500) DAY,
            u.TwoFactorMachineName, NULL) AS TwoFactorMachineName
  FROM DBUser u LEFT JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
  WHERE u.UserName = vName OR CONCAT(fn_AppNamespace(), '_', u.UserName) = vName OR u.EmailAddress = vName
  ORDER BY (u.UserName = vName OR CONCAT(fn_AppNamespace(), '_', u.UserName) = vName) DESC
  LIMIT 1;
END//

CREATE PROCEDURE usp_Permissions_SaveDBUser(INOUT DBUserID INT, IN DisplayName VARCHAR(100), IN EmailAddress VARCHAR(255),
  IN IsActive TINYINT(1), IN OfficePhone VARCHAR(50), IN TeamRoleID INT, IN UserInitials VARCHAR(10), IN UserName VARCHAR(100),
  IN UserRoleID INT, IN UserSignature TEXT, IN IsTestSystemUser TINYINT(1), IN HasTwoFactor TINYINT(1))
BEGIN
  DECLARE vOldEmail VARCHAR(255);
  IF UserName IS NULL OR TRIM(UserName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User Name is required';
  END IF;
  IF UserName REGEXP '[^A-Za-z0-9._-]' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User Name may contain only letters, digits, dots, dashes and underscores';
  END IF;
  IF DisplayName IS NULL OR TRIM(DisplayName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Display Name is required';
  END IF;
  IF UserRoleID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User Role is required';
  END IF;
  IF EXISTS (SELECT 1 FROM DBUser u WHERE u.UserName = TRIM(UserName) AND u.DBUserID <> COALESCE(DBUserID, 0)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*A User with this User Name already exists';
  END IF;
  IF COALESCE(DBUserID, 0) = 0 THEN
    INSERT INTO DBUser (UserName, DisplayName, EmailAddress, IsActive, OfficePhone, TeamRoleID, UserInitials, UserRoleID,
                        UserSignature, IsTestSystemUser, HasTwoFactor, IsPasswordResetRequired, TemporaryPassword,
                        IsTemporaryPassword, IsVerified)
    -- a user added here is a program (not web) user: no emailed verification, so verified at once
    VALUES (TRIM(UserName), DisplayName, EmailAddress, COALESCE(IsActive, 0), OfficePhone, TeamRoleID, UserInitials, UserRoleID,
            UserSignature, COALESCE(IsTestSystemUser, 0), COALESCE(HasTwoFactor, 0), 1,
            CONCAT('Tmp', fn_RandomCode(6), '!'), 1, 1);
    SET DBUserID = LAST_INSERT_ID();
  ELSE
    IF NOT EXISTS (SELECT 1 FROM DBUser u WHERE u.DBUserID = DBUserID) THEN
      SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User was not found';
    END IF;
    SELECT u.EmailAddress INTO vOldEmail FROM DBUser u WHERE u.DBUserID = DBUserID;
    UPDATE DBUser u SET u.UserName = TRIM(UserName), u.DisplayName = DisplayName, u.EmailAddress = EmailAddress,
           u.IsActive = COALESCE(IsActive, 0), u.OfficePhone = OfficePhone, u.TeamRoleID = TeamRoleID,
           u.UserInitials = UserInitials, u.UserRoleID = UserRoleID, u.UserSignature = UserSignature,
           u.IsTestSystemUser = COALESCE(IsTestSystemUser, 0), u.HasTwoFactor = COALESCE(HasTwoFactor, 0),
           u.IsEmailAddressChange = IF(NOT (vOldEmail <=> EmailAddress) AND u.IsWebUser = 1, 1, u.IsEmailAddressChange),
           u.IsVerified = IF(NOT (vOldEmail <=> EmailAddress) AND u.IsWebUser = 1, 0, u.IsVerified),
           u.UpdatedDateTime = NOW()
    WHERE u.DBUserID = DBUserID;
  END IF;
  UPDATE Config SET IsSecurityRefresh = 1;
END//

CREATE PROCEDURE usp_Permissions_DeleteDBUser(IN DBUserID INT)
BEGIN
  DECLARE vLogin VARCHAR(200);
  IF DBUserID = fn_CurrentDBUserID() THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*You cannot delete your own User';
  END IF;
  IF EXISTS (SELECT 1 FROM DBUser u WHERE u.DBUserID = DBUserID AND u.IsSystem = 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This User is built in and cannot be deleted';
  END IF;
  SELECT CONCAT(fn_AppNamespace(), '_', u.UserName) INTO vLogin FROM DBUser u WHERE u.DBUserID = DBUserID;
  DELETE FROM DBUser WHERE DBUser.DBUserID = DBUserID;
  IF vLogin IS NOT NULL AND fn_SQLUserExists(vLogin) = 1 THEN
    SET @sql = CONCAT('DROP USER IF EXISTS ', QUOTE(vLogin), '@''%''');
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END IF;
END//

CREATE PROCEDURE usp_Permissions_SaveDBUser_Options(INOUT DBUserID INT, IN IsAutoCollapseFilterPanel TINYINT(1), IN IsAutoCollapseLeftMenu TINYINT(1))
BEGIN
  UPDATE DBUser u SET u.IsAutoCollapseFilterPanel = COALESCE(IsAutoCollapseFilterPanel, 0),
         u.IsAutoCollapseLeftMenu = COALESCE(IsAutoCollapseLeftMenu, 0), u.UpdatedDateTime = NOW()
  WHERE u.DBUserID = DBUserID;
  IF ROW_COUNT() = 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User was not found';
  END IF;
END//

CREATE PROCEDURE usp_Permissions_SaveDBUser_IsNotActive(INOUT DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.IsActive = 0, u.UpdatedDateTime = NOW() WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_SaveDBUser_IsVerified(INOUT DBUserID INT, IN WebUID INT)
BEGIN
  UPDATE DBUser u SET u.IsVerified = 1, u.IsEmailAddressChange = 0, u.VerifyCode = NULL, u.UpdatedDateTime = NOW()
  WHERE u.DBUserID = DBUserID;
END//

-- Sets a user's password (the signed-in user's when no id is given): the stored hash, and the
-- MariaDB login <AppNamespace>_<UserName> when it is missing (an existing login's password is
-- changed by the screen's ALTER LOGIN ... OLD_PASSWORD after this save).
CREATE PROCEDURE usp_Permissions_SaveDBUserPassword(INOUT DBUserID INT, IN UserPassword VARCHAR(200), IN WebUID INT)
BEGIN
  DECLARE vLogin VARCHAR(200);
  DECLARE vMin INT; DECLARE vMax INT;
  SELECT COALESCE(PasswordMinLength, 1), COALESCE(PasswordMaxLength, 128) INTO vMin, vMax FROM Config ORDER BY ConfigID LIMIT 1;
  IF UserPassword IS NULL OR CHAR_LENGTH(UserPassword) < COALESCE(vMin, 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The password is too short';
  END IF;
  IF CHAR_LENGTH(UserPassword) > COALESCE(vMax, 128) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The password is too long';
  END IF;
  SET DBUserID = COALESCE(DBUserID, fn_CurrentDBUserID());
  SELECT CONCAT(fn_AppNamespace(), '_', u.UserName) INTO vLogin FROM DBUser u WHERE u.DBUserID = DBUserID;
  IF vLogin IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User was not found';
  END IF;
  UPDATE DBUser u SET u.PasswordHash = fn_PasswordHash(u.DBUserID, UserPassword), u.PasswordChangedDateTime = NOW(),
         u.IsTemporaryPassword = 0, u.TemporaryPassword = NULL, u.IsPasswordResetRequired = 0, u.FailedLoginCount = 0,
         u.IsLocked = 0, u.UpdatedDateTime = NOW()
  WHERE u.DBUserID = DBUserID;
  SET @sql = CONCAT('CREATE USER IF NOT EXISTS ', QUOTE(vLogin), '@''%'' IDENTIFIED BY ', QUOTE(UserPassword));
  PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  CALL usp_Permissions_ProcessSQLRoleMember_AddAll();
END//

-- ReturnValue (DBUserID) is the user's id when the password matches, NULL otherwise.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_CheckPassword(INOUT DBUserID INT, IN UserPassword VARCHAR(200), IN WebUID INT)
BEGIN
  DECLARE vID INT;
  SELECT u.DBUserID INTO vID FROM DBUser u
  WHERE u.DBUserID = COALESCE(DBUserID, fn_CurrentDBUserID())
    AND (u.PasswordHash = fn_PasswordHash(u.DBUserID, UserPassword)
         OR (u.IsTemporaryPassword = 1 AND u.TemporaryPassword = UserPassword));
  IF vID IS NULL THEN
    UPDATE DBUser u SET u.FailedLoginCount = u.FailedLoginCount + 1 WHERE u.DBUserID = COALESCE(DBUserID, fn_CurrentDBUserID());
  END IF;
  SET DBUserID = vID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_IsTemporaryPassword(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.IsTemporaryPassword = 1, u.TemporaryPassword = COALESCE(u.TemporaryPassword, CONCAT('Tmp', fn_RandomCode(6), '!'))
  WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_Disable(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.IsActive = 0, u.UpdatedDateTime = NOW() WHERE u.DBUserID = DBUserID;
  UPDATE LoginSession s SET s.HasExpired = 1, s.ExpiredDateTime = NOW() WHERE s.DBUserID = DBUserID AND s.HasExpired = 0;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_UnlockAccount(IN UserName VARCHAR(100))
BEGIN
  UPDATE DBUser u SET u.IsLocked = 0, u.FailedLoginCount = 0, u.UpdatedDateTime = NOW()
  WHERE u.UserName = UserName OR CONCAT(fn_AppNamespace(), '_', u.UserName) = UserName;
  IF ROW_COUNT() = 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User was not found';
  END IF;
END//

-- Marks a user for a password reset: a new temporary password that the security refresh job
-- emails and sets on the login.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetRequired(IN DBUserID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM DBUser u WHERE u.DBUserID = DBUserID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The User was not found';
  END IF;
  UPDATE DBUser u SET u.IsPasswordResetRequired = 1, u.IsTemporaryPassword = 1,
         u.TemporaryPassword = CONCAT('Tmp', fn_RandomCode(6), '!'), u.PasswordResetEmailSentDateTime = NULL,
         u.UpdatedDateTime = NOW()
  WHERE u.DBUserID = DBUserID;
  UPDATE Config SET IsSecurityRefresh = 1;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetRequiredAll(IN IsWindowsUser TINYINT(1))
BEGIN
  UPDATE DBUser u SET u.IsPasswordResetRequired = 1, u.IsTemporaryPassword = 1,
         u.TemporaryPassword = CONCAT('Tmp', fn_RandomCode(6), '!'), u.PasswordResetEmailSentDateTime = NULL,
         u.UpdatedDateTime = NOW()
  WHERE u.IsActive = 1 AND u.IsSystem = 0 AND (COALESCE(IsWindowsUser, 0) = 0 OR u.IsWindowsUser = 1);
  UPDATE Config SET IsSecurityRefresh = 1;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetRequest(IN DBUserID INT, IN WebUID INT, IN IsMissingLogin TINYINT(1))
BEGIN
  UPDATE DBUser u SET u.PasswordResetRequestDateTime = NOW(), u.VerifyCode = fn_RandomCode(6),
         u.IsPasswordResetRequired = IF(COALESCE(IsMissingLogin, 0) = 1, 1, u.IsPasswordResetRequired),
         u.TemporaryPassword = IF(COALESCE(IsMissingLogin, 0) = 1, COALESCE(u.TemporaryPassword, CONCAT('Tmp', fn_RandomCode(6), '!')), u.TemporaryPassword),
         u.IsTemporaryPassword = IF(COALESCE(IsMissingLogin, 0) = 1, 1, u.IsTemporaryPassword)
  WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetEmailSent(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.PasswordResetEmailSentDateTime = NOW(), u.IsPasswordResetRequired = 0 WHERE u.DBUserID = DBUserID;
END//

-- CompositeUserName is the user name the login dialog takes (SecurityHelper.ProcessUser's).
CREATE PROCEDURE usp_Permissions_GetDBUser_IsPasswordResetRequired()
BEGIN
  SELECT u.DBUserID, u.DisplayName, u.UserName AS CompositeUserName, u.EmailAddress,
         u.IsWindowsUser, u.IsWebUser, u.TemporaryPassword, u.VerifyCode, u.UserName
  FROM DBUser u
  WHERE u.IsPasswordResetRequired = 1 AND u.IsActive = 1
  ORDER BY u.DBUserID;
END//

CREATE PROCEDURE usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending()
BEGIN
  SELECT u.DBUserID, u.DisplayName, CONCAT(fn_AppNamespace(), '_', u.UserName) AS CompositeUserName, u.EmailAddress
  FROM DBUser u
  WHERE u.IsPasswordResetRequired = 1 AND u.IsActive = 1 AND u.PasswordResetEmailSentDateTime IS NULL;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_SqlLoginAgentPassword(IN UserPassword VARCHAR(200))
BEGIN
  DECLARE vLogin VARCHAR(200) DEFAULT CONCAT(fn_AppNamespace(), '_Agent');
  IF UserPassword IS NULL OR UserPassword = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The password is required';
  END IF;
  SET @sql = CONCAT('CREATE USER IF NOT EXISTS ', QUOTE(vLogin), '@''%'' IDENTIFIED BY ', QUOTE(UserPassword));
  PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  SET @sql = CONCAT('ALTER USER ', QUOTE(vLogin), '@''%'' IDENTIFIED BY ', QUOTE(UserPassword));
  PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  SET @sql = CONCAT('GRANT EXECUTE, SELECT, INSERT, UPDATE, DELETE ON ', DATABASE(), '.* TO ', QUOTE(vLogin), '@''%''');
  PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
END//

-- Email verification and two-factor codes ----------------------------------------------------

CREATE PROCEDURE usp_Permissions_ProcessDBUser_VerifyRequest(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.VerifyCode = fn_RandomCode(6), u.VerifyRequestDateTime = NOW(), u.VerifyEmailSentDateTime = NULL
  WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_VerifyEmailSent(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.VerifyEmailSentDateTime = NOW() WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_VerifyEmailSentDateTime(IN DBUserID INT, IN `Undo` TINYINT(1))
BEGIN
  UPDATE DBUser u SET u.VerifyEmailSentDateTime = IF(COALESCE(`Undo`, 0) = 1, NULL, NOW()) WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_GetDBUser_IsNotVerified()
BEGIN
  SELECT u.DBUserID, u.DisplayName, CONCAT(fn_AppNamespace(), '_', u.UserName) AS CompositeUserName, u.EmailAddress,
         u.IsWindowsUser, u.IsEmailAddressChange, u.VerifyCode, u.IsAdminSignUp
  FROM DBUser u
  WHERE u.IsVerified = 0 AND u.IsActive = 1 AND u.EmailAddress IS NOT NULL AND u.VerifyEmailSentDateTime IS NULL;
END//

-- ReturnValue is the user's id when the code matches.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_VerifyCode(INOUT DBUserID INT, IN IsPasswordResetRequired TINYINT(1), IN VerifyCode VARCHAR(20), IN WebUID INT)
BEGIN
  DECLARE vID INT;
  SELECT u.DBUserID INTO vID FROM DBUser u WHERE u.DBUserID = DBUserID AND u.VerifyCode = VerifyCode;
  IF vID IS NOT NULL THEN
    UPDATE DBUser u SET u.IsVerified = 1, u.IsEmailAddressChange = 0, u.VerifyCode = NULL,
           u.IsPasswordResetRequired = IF(COALESCE(IsPasswordResetRequired, 0) = 1, 1, u.IsPasswordResetRequired)
    WHERE u.DBUserID = vID;
  END IF;
  SET DBUserID = vID;
END//

-- The code of the login's second step (IsVerify / IsPasswordReset: the emailed verify code; else
-- the emailed access code, less than 15 minutes old, or the authenticator app's current code).
-- ReturnValue is the user's id; a wrong or expired code is refused.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_ValidateCode(INOUT DBUserID INT, IN IsPasswordReset TINYINT(1), IN IsVerify TINYINT(1), IN ValidationCode VARCHAR(20), IN WebUID INT)
BEGIN
  DECLARE vID INT;
  SELECT u.DBUserID INTO vID FROM DBUser u
  WHERE u.DBUserID = DBUserID AND IF(COALESCE(IsVerify, 0) = 1 OR COALESCE(IsPasswordReset, 0) = 1,
          u.VerifyCode = ValidationCode,
          (u.TwoFactorAccessCode = ValidationCode AND u.TwoFactorAccessCodeDateTime >= NOW() - INTERVAL 15 MINUTE)
          OR fn_TotpMatches(u.TwoFactorSecretKey, ValidationCode) = 1);
  IF vID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The code is not valid or has expired';
  END IF;
  UPDATE DBUser u SET u.VerifyCode = IF(COALESCE(IsVerify, 0) = 1 OR COALESCE(IsPasswordReset, 0) = 1, NULL, u.VerifyCode),
         u.TwoFactorAccessCode = IF(COALESCE(IsVerify, 0) = 1 OR COALESCE(IsPasswordReset, 0) = 1, u.TwoFactorAccessCode, NULL),
         u.IsVerified = IF(COALESCE(IsVerify, 0) = 1, 1, u.IsVerified),
         u.IsPasswordResetRequired = IF(COALESCE(IsPasswordReset, 0) = 1, 1, u.IsPasswordResetRequired)
  WHERE u.DBUserID = vID;
  SET DBUserID = vID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_Verified(INOUT DBUserID INT, IN WebUID INT)
BEGIN
  UPDATE DBUser u SET u.IsVerified = 1, u.IsEmailAddressChange = 0, u.VerifyCode = NULL WHERE u.DBUserID = DBUserID;
  IF ROW_COUNT() = 0 AND NOT EXISTS (SELECT 1 FROM DBUser u WHERE u.DBUserID = DBUserID) THEN
    SET DBUserID = NULL;
  END IF;
END//

-- Removes users who never verified their email within a day of being added (and never logged in).
CREATE PROCEDURE usp_Permissions_ProcessDBUser_DeleteUnverified()
BEGIN
  DELETE u FROM DBUser u
  WHERE u.IsVerified = 0 AND u.IsAdminSignUp = 1 AND u.AddedDateTime < NOW() - INTERVAL 1 DAY
    AND NOT EXISTS (SELECT 1 FROM LoginSession s WHERE s.DBUserID = u.DBUserID);
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_DeleteIsNotVerified()
BEGIN
  DELETE u FROM DBUser u
  WHERE u.IsVerified = 0 AND u.IsSystem = 0 AND u.VerifyEmailSentDateTime < NOW() - INTERVAL 7 DAY
    AND NOT EXISTS (SELECT 1 FROM LoginSession s WHERE s.DBUserID = u.DBUserID);
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.TwoFactorAccessCode = fn_RandomCode(6), u.TwoFactorAccessCodeDateTime = NOW(), u.TwoFactorSentDateTime = NULL
  WHERE u.DBUserID = DBUserID;
END//

-- ReturnValue is the user's id when the code matches and is less than 15 minutes old.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_TwoFactorAccessCode(INOUT DBUserID INT, IN TwoFactorAccessCode VARCHAR(20), IN WebUID INT)
BEGIN
  DECLARE vID INT;
  SELECT u.DBUserID INTO vID FROM DBUser u
  WHERE u.DBUserID = DBUserID AND u.TwoFactorAccessCode = TwoFactorAccessCode
    AND u.TwoFactorAccessCodeDateTime >= NOW() - INTERVAL 15 MINUTE;
  IF vID IS NOT NULL THEN
    UPDATE DBUser u SET u.TwoFactorAccessCode = NULL, u.TwoFactorLoginDateTime = NOW() WHERE u.DBUserID = vID;
  END IF;
  SET DBUserID = vID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_TwoFactorSentDateTime(IN DBUserID INT, IN `Undo` TINYINT(1))
BEGIN
  UPDATE DBUser u SET u.TwoFactorSentDateTime = IF(COALESCE(`Undo`, 0) = 1, NULL, NOW()) WHERE u.DBUserID = DBUserID;
END//

CREATE PROCEDURE usp_Permissions_GetDBUser_IsNotTwoFactorSent()
BEGIN
  SELECT u.DBUserID, u.DisplayName, CONCAT(fn_AppNamespace(), '_', u.UserName) AS CompositeUserName, u.EmailAddress
  FROM DBUser u
  WHERE u.TwoFactorAccessCode IS NOT NULL AND u.TwoFactorSentDateTime IS NULL AND u.IsActive = 1;
END//

-- The user's authenticator secret (base32, as the apps take it) is made once, at the first request.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.TwoFactorSecretKey = fn_RandomBase32(16),
         u.TwoFactorAuthenticatorRequestDateTime = NOW(), u.TwoFactorAuthenticatorEmailSentDateTime = NULL
  WHERE u.DBUserID = DBUserID AND u.TwoFactorSecretKey IS NULL;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.TwoFactorAuthenticatorEmailSentDateTime = NOW() WHERE u.DBUserID = DBUserID;
END//

-- Forced log-out and sessions -----------------------------------------------------------------

CREATE PROCEDURE usp_Permissions_ProcessDBUser_ForcedLogOutDateTime(IN DBUserID INT, IN LogOutNotes VARCHAR(1000), IN UserRoleID INT)
BEGIN
  UPDATE DBUser u SET u.ForcedLogOutDateTime = NOW(), u.LogOutNotes = LogOutNotes
  WHERE (DBUserID IS NULL OR u.DBUserID = DBUserID) AND (UserRoleID IS NULL OR u.UserRoleID = UserRoleID)
    AND (DBUserID IS NOT NULL OR UserRoleID IS NOT NULL OR u.DBUserID <> COALESCE(fn_CurrentDBUserID(), 0));
END//

-- A row when the user has been told to log out since logging in (or a deployment is running).
CREATE PROCEDURE usp_Permissions_GetDBUser_ForcedLogOut(IN DBUserID INT)
BEGIN
  DECLARE vID INT DEFAULT COALESCE(DBUserID, fn_CurrentDBUserID());
  DECLARE vDeploy TINYINT(1) DEFAULT COALESCE((SELECT IsDeploymentInProgress FROM Config ORDER BY ConfigID LIMIT 1), 0);
  SELECT u.DBUserID, u.ForcedLogOutDateTime, fn_Bit(vDeploy) AS IsDeploymentInProgress, u.LogOutNotes
  FROM DBUser u
  WHERE u.DBUserID = vID
    AND (vDeploy = 1 OR u.IsActive = 0 OR u.ForcedLogOutDateTime > COALESCE(
          (SELECT MAX(s.AddedDateTime) FROM LoginSession s WHERE s.DBUserID = u.DBUserID), '1900-01-01'));
END//

CREATE PROCEDURE usp_Permissions_ProcessLogin(INOUT DBUserID INT, IN ProcessID INT, IN DeviceName VARCHAR(100), IN IsTrustDevice TINYINT(1), IN TwoFactorTypeID INT)
BEGIN
  DECLARE vID INT DEFAULT COALESCE(DBUserID, fn_CurrentDBUserID());
  DECLARE vActive TINYINT(1); DECLARE vLocked TINYINT(1); DECLARE vRole INT;
  IF vID IS NULL THEN
    INSERT INTO UnauthorisedSession (LoginName, MachineName, AppName, ProcessID, SQLSessionID)
    VALUES (fn_LoginName(), DeviceName, fn_AppNamespace(), ProcessID, CONNECTION_ID());
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This login is not set up as a User of the application';
  END IF;
  SELECT u.IsActive, u.IsLocked, u.UserRoleID INTO vActive, vLocked, vRole FROM DBUser u WHERE u.DBUserID = vID;
  IF vActive IS NULL OR vActive = 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Your User account is not active';
  END IF;
  IF vLocked = 1 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Your User account is locked';
  END IF;
  IF vRole IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*Your User account has no User Role';
  END IF;
  INSERT INTO LoginSession (DBUserID, ProcessID, MachineName, ConnectionID, TwoFactorTypeID, IsTrustDevice)
  VALUES (vID, ProcessID, DeviceName, CONNECTION_ID(), TwoFactorTypeID, COALESCE(IsTrustDevice, 0));
  UPDATE DBUser u SET u.FailedLoginCount = 0,
         u.TwoFactorLoginDateTime = IF(TwoFactorTypeID IS NOT NULL AND COALESCE(IsTrustDevice, 0) = 1, NOW(), u.TwoFactorLoginDateTime),
         u.TwoFactorMachineName = IF(TwoFactorTypeID IS NOT NULL AND COALESCE(IsTrustDevice, 0) = 1, DeviceName, u.TwoFactorMachineName)
  WHERE u.DBUserID = vID;
  SET DBUserID = vID;
END//

CREATE PROCEDURE usp_Permissions_GetLoginSession(IN DBUserID INT)
BEGIN
  SELECT s.SessionID, s.DBUserID, s.ProcessID, s.AddedDateTime FROM LoginSession s
  WHERE s.HasExpired = 0 AND (DBUserID IS NULL OR s.DBUserID = DBUserID)
  ORDER BY s.AddedDateTime DESC;
END//

CREATE PROCEDURE usp_Permissions_SaveLoginSession(INOUT DBUserID INT, IN HasExpired TINYINT(1), IN ProcessID INT, IN MachineName VARCHAR(100))
BEGIN
  DECLARE vID INT DEFAULT COALESCE(DBUserID, fn_CurrentDBUserID());
  IF vID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This login is not set up as a User of the application';
  END IF;
  IF COALESCE(HasExpired, 0) = 1 THEN
    UPDATE LoginSession s SET s.HasExpired = 1, s.ExpiredDateTime = NOW()
    WHERE s.DBUserID = vID AND s.HasExpired = 0 AND (ProcessID IS NULL OR s.ProcessID = ProcessID)
      AND (MachineName IS NULL OR s.MachineName = MachineName);
  ELSE
    INSERT INTO LoginSession (DBUserID, ProcessID, MachineName, ConnectionID) VALUES (vID, ProcessID, MachineName, CONNECTION_ID());
  END IF;
  SET DBUserID = vID;
END//

CREATE PROCEDURE usp_Permissions_ProcessDBUser_Unauthorised(INOUT DBUserID INT)
BEGIN
  INSERT INTO UnauthorisedSession (DBUserID, LoginName, AppName, SQLSessionID)
  VALUES (DBUserID, fn_LoginName(), fn_AppNamespace(), CONNECTION_ID());
  UPDATE LoginSession s SET s.HasExpired = 1, s.ExpiredDateTime = NOW() WHERE s.DBUserID = DBUserID AND s.HasExpired = 0;
END//

CREATE PROCEDURE usp_Permissions_GetUnauthorisedSession()
BEGIN
  SELECT fn_Int(x.SQLSessionID) AS SQLSessionID, x.DBUserID, u.DisplayName, u.EmailAddress, u.UserName, x.LoginName, x.MachineName, x.AppName,
         x.LoginDateTime, x.ProcessID
  FROM UnauthorisedSession x LEFT JOIN DBUser u ON u.DBUserID = x.DBUserID
  ORDER BY x.LoginDateTime DESC;
END//

CREATE PROCEDURE usp_Permissions_ProcessConfig_ClearSecurityRefresh()
BEGIN
  UPDATE Config SET IsSecurityRefresh = 0;
END//

-- MariaDB logins and roles behind the users ---------------------------------------------------

-- Logins of this application (<AppNamespace>_...) with grants on this database whose user is gone or inactive.
CREATE PROCEDURE usp_Permissions_GetSQLUser_Inactive()
BEGIN
  SELECT DISTINCT m.User AS UserName FROM mysql.user m
  WHERE m.is_role = 'N' AND m.User LIKE CONCAT(fn_AppNamespace(), '\_%') AND m.User <> CONCAT(fn_AppNamespace(), '_Agent')
    AND EXISTS (SELECT 1 FROM mysql.db d WHERE d.User = m.User AND d.Db = DATABASE())
    AND NOT EXISTS (SELECT 1 FROM DBUser u WHERE CONCAT(fn_AppNamespace(), '_', u.UserName) = m.User AND u.IsActive = 1)
  ORDER BY m.User;
END//

-- Active users whose login exists but has no default role matching their user role.
CREATE PROCEDURE usp_Permissions_GetSQLUser_Invalid()
BEGIN
  SELECT CONCAT(fn_AppNamespace(), '_', u.UserName) AS UserName FROM DBUser u
  JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
  WHERE u.IsActive = 1 AND fn_SQLUserExists(CONCAT(fn_AppNamespace(), '_', u.UserName)) = 1
    AND NOT EXISTS (SELECT 1 FROM mysql.roles_mapping rm WHERE rm.User = CONCAT(fn_AppNamespace(), '_', u.UserName) AND rm.Role = r.SQLRoleName)
  ORDER BY u.UserName;
END//

CREATE PROCEDURE usp_Permissions_GetSQLUser_IsMissing()
BEGIN
  SELECT u.UserName FROM DBUser u
  WHERE u.IsActive = 1 AND fn_SQLUserExists(CONCAT(fn_AppNamespace(), '_', u.UserName)) = 0
  ORDER BY u.UserName;
END//

CREATE PROCEDURE usp_Permissions_GetSQLRole_Inactive()
BEGIN
  SELECT m.User AS SQLRoleName FROM mysql.user m
  WHERE m.is_role = 'Y' AND m.User LIKE CONCAT(fn_AppNamespace(), '\_%')
    AND NOT EXISTS (SELECT 1 FROM DBUserRole r WHERE r.SQLRoleName = m.User)
  ORDER BY m.User;
END//

-- Creates the missing roles and drops the roles no user role names.
CREATE PROCEDURE usp_Permissions_ProcessSQLRoleAll()
BEGIN
  DECLARE vName VARCHAR(200);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cMissing CURSOR FOR SELECT r.SQLRoleName FROM DBUserRole r WHERE r.SQLRoleName IS NOT NULL AND fn_SQLRoleExists(r.SQLRoleName) = 0;
  DECLARE cOld CURSOR FOR SELECT m.User FROM mysql.user m WHERE m.is_role = 'Y' AND m.User LIKE CONCAT(fn_AppNamespace(), '\_%')
    AND NOT EXISTS (SELECT 1 FROM DBUserRole r WHERE r.SQLRoleName = m.User);
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cOld;
  l1: LOOP
    FETCH cOld INTO vName;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SET @sql = CONCAT('DROP ROLE IF EXISTS ', QUOTE(vName));
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cOld;
  SET vDone = 0;
  OPEN cMissing;
  l2: LOOP
    FETCH cMissing INTO vName;
    IF vDone = 1 THEN LEAVE l2; END IF;
    SET @sql = CONCAT('CREATE ROLE IF NOT EXISTS ', QUOTE(vName));
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cMissing;
END//

-- Grants each application role what its users need on this database.
CREATE PROCEDURE usp_Permissions_ProcessRevokeAndGrant()
BEGIN
  DECLARE vName VARCHAR(200);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cRoles CURSOR FOR SELECT r.SQLRoleName FROM DBUserRole r WHERE r.SQLRoleName IS NOT NULL AND fn_SQLRoleExists(r.SQLRoleName) = 1;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cRoles;
  l1: LOOP
    FETCH cRoles INTO vName;
    IF vDone = 1 THEN LEAVE l1; END IF;
    BEGIN
      DECLARE CONTINUE HANDLER FOR SQLEXCEPTION BEGIN END;
      SET @sql = CONCAT('REVOKE ALL PRIVILEGES ON ', DATABASE(), '.* FROM ', QUOTE(vName));
      PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
    END;
    SET @sql = CONCAT('GRANT EXECUTE, SELECT, INSERT, UPDATE, DELETE, SHOW VIEW ON ', DATABASE(), '.* TO ', QUOTE(vName));
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cRoles;
END//

-- Gives every active user's login its user role's role (as default role).
CREATE PROCEDURE usp_Permissions_ProcessSQLRoleMember_AddAll()
BEGIN
  DECLARE vLogin VARCHAR(200); DECLARE vRole VARCHAR(200);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cUsers CURSOR FOR
    SELECT CONCAT(fn_AppNamespace(), '_', u.UserName), r.SQLRoleName FROM DBUser u JOIN DBUserRole r ON r.UserRoleID = u.UserRoleID
    WHERE u.IsActive = 1 AND r.SQLRoleName IS NOT NULL;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cUsers;
  l1: LOOP
    FETCH cUsers INTO vLogin, vRole;
    IF vDone = 1 THEN LEAVE l1; END IF;
    IF fn_SQLUserExists(vLogin) = 1 THEN
      IF fn_SQLRoleExists(vRole) = 0 THEN
        SET @sql = CONCAT('CREATE ROLE IF NOT EXISTS ', QUOTE(vRole));
        PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
        SET @sql = CONCAT('GRANT EXECUTE, SELECT, INSERT, UPDATE, DELETE, SHOW VIEW ON ', DATABASE(), '.* TO ', QUOTE(vRole));
        PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
      END IF;
      SET @sql = CONCAT('GRANT ', QUOTE(vRole), ' TO ', QUOTE(vLogin), '@''%''');
      PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
      SET @sql = CONCAT('SET DEFAULT ROLE ', QUOTE(vRole), ' FOR ', QUOTE(vLogin), '@''%''');
      PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
    END IF;
  END LOOP;
  CLOSE cUsers;
END//

CREATE PROCEDURE usp_Permissions_ProcessSQLRoleMember_DropAll()
BEGIN
  DECLARE vLogin VARCHAR(200); DECLARE vHost VARCHAR(200); DECLARE vRole VARCHAR(200);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cMembers CURSOR FOR
    SELECT rm.User, rm.Host, rm.Role FROM mysql.roles_mapping rm
    WHERE rm.Role LIKE CONCAT(fn_AppNamespace(), '\_%') AND rm.User LIKE CONCAT(fn_AppNamespace(), '\_%');
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cMembers;
  l1: LOOP
    FETCH cMembers INTO vLogin, vHost, vRole;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SET @sql = CONCAT('REVOKE ', QUOTE(vRole), ' FROM ', QUOTE(vLogin), '@', QUOTE(vHost));
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cMembers;
END//

DELIMITER ;
