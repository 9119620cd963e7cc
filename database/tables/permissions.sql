-- Permissions domain: users, roles, security groups, permission types, sessions.
-- Booleans are TINYINT(1) (sent as bit); computed flags in results go through fn_Bit (system.sql).

CREATE TABLE DBMenuSection (
  MenuSectionID INT AUTO_INCREMENT PRIMARY KEY,
  MenuSectionName VARCHAR(100) NOT NULL,
  SortOrder INT NOT NULL DEFAULT 0
);

CREATE TABLE DBSecurityGroup (
  SecurityGroupID INT AUTO_INCREMENT PRIMARY KEY,
  SecurityGroupName VARCHAR(100) NOT NULL UNIQUE,
  AdminName VARCHAR(100) NULL,
  MenuSectionID INT NULL,
  SortOrder INT NOT NULL DEFAULT 0,
  IsSystem TINYINT(1) NOT NULL DEFAULT 0,
  CONSTRAINT FK_DBSecurityGroup_MenuSection FOREIGN KEY (MenuSectionID) REFERENCES DBMenuSection (MenuSectionID)
);

CREATE TABLE PermissionType (
  PermissionTypeID INT AUTO_INCREMENT PRIMARY KEY,
  PermissionTypeName VARCHAR(50) NOT NULL,
  AdminName VARCHAR(50) NOT NULL
);

CREATE TABLE TwoFactorType (
  TwoFactorTypeID INT AUTO_INCREMENT PRIMARY KEY,
  TwoFactorTypeName VARCHAR(50) NOT NULL
);

CREATE TABLE DBUserRole (
  UserRoleID INT AUTO_INCREMENT PRIMARY KEY,
  UserRoleName VARCHAR(100) NOT NULL UNIQUE,
  SQLRoleName VARCHAR(100) NULL,
  AdminName VARCHAR(100) NULL,
  IsSystem TINYINT(1) NOT NULL DEFAULT 0,
  IsAdmin TINYINT(1) NOT NULL DEFAULT 0,
  IsWebUser TINYINT(1) NOT NULL DEFAULT 0,
  IsWindowsUser TINYINT(1) NOT NULL DEFAULT 1,
  IsWebServiceUser TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE DBUserRoleSecurity (
  UserRoleSecurityID INT AUTO_INCREMENT PRIMARY KEY,
  UserRoleID INT NOT NULL,
  SecurityGroupID INT NOT NULL,
  PermissionTypeID INT NOT NULL,
  UpdatedDateTime DATETIME NULL,
  UpdatedByUserName VARCHAR(100) NULL,
  UNIQUE KEY UQ_DBUserRoleSecurity (UserRoleID, SecurityGroupID),
  CONSTRAINT FK_DBUserRoleSecurity_Role FOREIGN KEY (UserRoleID) REFERENCES DBUserRole (UserRoleID) ON DELETE CASCADE,
  CONSTRAINT FK_DBUserRoleSecurity_Group FOREIGN KEY (SecurityGroupID) REFERENCES DBSecurityGroup (SecurityGroupID) ON DELETE CASCADE,
  CONSTRAINT FK_DBUserRoleSecurity_Type FOREIGN KEY (PermissionTypeID) REFERENCES PermissionType (PermissionTypeID)
);

CREATE TABLE DBUser (
  DBUserID INT AUTO_INCREMENT PRIMARY KEY,
  UserName VARCHAR(100) NOT NULL UNIQUE,
  DisplayName VARCHAR(100) NOT NULL,
  EmailAddress VARCHAR(255) NULL,
  IsActive TINYINT(1) NOT NULL DEFAULT 1,
  OfficePhone VARCHAR(50) NULL,
  TeamRoleID INT NULL,
  UserInitials VARCHAR(10) NULL,
  UserRoleID INT NULL,
  UserSignature TEXT NULL,
  IsTestSystemUser TINYINT(1) NOT NULL DEFAULT 0,
  HasTwoFactor TINYINT(1) NOT NULL DEFAULT 0,
  TwoFactorSecretKey VARCHAR(100) NULL,
  IsAutoCollapseFilterPanel TINYINT(1) NOT NULL DEFAULT 0,
  IsAutoCollapseLeftMenu TINYINT(1) NOT NULL DEFAULT 0,
  IsWebUser TINYINT(1) NOT NULL DEFAULT 0,
  IsWindowsUser TINYINT(1) NOT NULL DEFAULT 1,
  IsSystem TINYINT(1) NOT NULL DEFAULT 0,
  IsVerified TINYINT(1) NOT NULL DEFAULT 0,
  IsEmailAddressChange TINYINT(1) NOT NULL DEFAULT 0,
  IsAdminSignUp TINYINT(1) NOT NULL DEFAULT 0,
  VerifyCode VARCHAR(20) NULL,
  VerifyRequestDateTime DATETIME NULL,
  VerifyEmailSentDateTime DATETIME NULL,
  PasswordHash VARCHAR(64) NULL,
  PasswordChangedDateTime DATETIME NULL,
  TemporaryPassword VARCHAR(50) NULL,
  IsTemporaryPassword TINYINT(1) NOT NULL DEFAULT 0,
  IsPasswordResetRequired TINYINT(1) NOT NULL DEFAULT 0,
  PasswordResetRequestDateTime DATETIME NULL,
  PasswordResetEmailSentDateTime DATETIME NULL,
  TwoFactorAccessCode VARCHAR(20) NULL,
  TwoFactorAccessCodeDateTime DATETIME NULL,
  TwoFactorSentDateTime DATETIME NULL,
  TwoFactorAuthenticatorRequestDateTime DATETIME NULL,
  TwoFactorAuthenticatorEmailSentDateTime DATETIME NULL,
  TwoFactorLoginDateTime DATETIME NULL,
  TwoFactorMachineName VARCHAR(100) NULL,
  ForcedLogOutDateTime DATETIME NULL,
  LogOutNotes VARCHAR(1000) NULL,
  FailedLoginCount INT NOT NULL DEFAULT 0,
  IsLocked TINYINT(1) NOT NULL DEFAULT 0,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  UpdatedDateTime DATETIME NULL,
  CONSTRAINT FK_DBUser_Role FOREIGN KEY (UserRoleID) REFERENCES DBUserRole (UserRoleID)
);

CREATE TABLE LoginSession (
  SessionID INT AUTO_INCREMENT PRIMARY KEY,
  DBUserID INT NOT NULL,
  ProcessID INT NULL,
  MachineName VARCHAR(100) NULL,
  ConnectionID BIGINT NULL,
  TwoFactorTypeID INT NULL,
  IsTrustDevice TINYINT(1) NOT NULL DEFAULT 0,
  HasExpired TINYINT(1) NOT NULL DEFAULT 0,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ExpiredDateTime DATETIME NULL,
  CONSTRAINT FK_LoginSession_DBUser FOREIGN KEY (DBUserID) REFERENCES DBUser (DBUserID) ON DELETE CASCADE
);

CREATE TABLE UnauthorisedSession (
  UnauthorisedSessionID INT AUTO_INCREMENT PRIMARY KEY,
  DBUserID INT NULL,
  LoginName VARCHAR(200) NULL,
  MachineName VARCHAR(100) NULL,
  AppName VARCHAR(100) NULL,
  ProcessID INT NULL,
  SQLSessionID BIGINT NULL,
  LoginDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);
