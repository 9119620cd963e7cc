-- System domain: settings, versions, schedules and jobs, logs, remote servers, reference lists.

-- Result-type helpers for every domain: MariaDB types a computed flag or count as INT/BIGINT;
-- the program reads flags as bit and ids/counts as int, so computed columns go through these.
CREATE FUNCTION fn_Bit(Value BIGINT) RETURNS TINYINT(1) DETERMINISTIC RETURN CASE WHEN Value IS NULL THEN NULL WHEN Value <> 0 THEN 1 ELSE 0 END;
CREATE FUNCTION fn_Int(Value BIGINT) RETURNS INT DETERMINISTIC RETURN Value;

CREATE TABLE TrafficLight (
  TrafficLightID INT AUTO_INCREMENT PRIMARY KEY,
  TrafficLightName VARCHAR(50) NOT NULL,
  AdminName VARCHAR(50) NOT NULL,
  BackColorHex VARCHAR(10) NULL,
  ForeColorHex VARCHAR(10) NULL
);

CREATE TABLE Config (
  ConfigID INT AUTO_INCREMENT PRIMARY KEY,
  AppID INT NULL,
  AppNamespace VARCHAR(50) NOT NULL,
  DatabaseID INT NULL,
  AlertEmailAddress VARCHAR(255) NULL,
  CCEmailAddress VARCHAR(255) NULL,
  TestEmailAddress VARCHAR(255) NULL,
  ApplicationColor VARCHAR(20) NULL,
  ApplicationImage LONGBLOB NULL,
  ReportImage LONGBLOB NULL,
  AdditionalReportImage LONGBLOB NULL,
  WebImage LONGBLOB NULL,
  WebImageSmall LONGBLOB NULL,
  WebIcon LONGBLOB NULL,
  BackupDateTime DATETIME NULL,
  BackupFileFolder VARCHAR(500) NULL,
  BackupMaxNoOfUpload INT NULL,
  BCPRoot VARCHAR(500) NULL,
  BlobStorageRemoteServerID INT NULL,
  SecurityRemoteServerID INT NULL,
  WebRemoteServerID INT NULL,
  CompanyAddressDetails TEXT NULL,
  CompanyContactDetails TEXT NULL,
  CompanyFooter TEXT NULL,
  DefaultSignature TEXT NULL,
  JobFooterText TEXT NULL,
  QuoteFooterText TEXT NULL,
  CurrentDateTime DATETIME NULL,
  DeploymentDateTime DATETIME NULL,
  InitialJobNo INT NULL,
  InitialPurchaseOrderNo INT NULL,
  IsDeploymentInProgress TINYINT(1) NOT NULL DEFAULT 0,
  IsSecurityRefresh TINYINT(1) NOT NULL DEFAULT 0,
  IsWebsiteActionNotification TINYINT(1) NOT NULL DEFAULT 0,
  IsWebsiteOffline TINYINT(1) NOT NULL DEFAULT 0,
  IsWebCacheExpiry TINYINT(1) NOT NULL DEFAULT 0,
  IsAutoLogOut TINYINT(1) NOT NULL DEFAULT 0,
  MaxInactivityMins INT NULL,
  PasswordExpiryDays INT NULL,
  PasswordExpiryNotifyDays INT NULL,
  PasswordMaxChangesPerDay INT NULL,
  PasswordMaxLength INT NULL,
  PasswordMinLength INT NULL,
  PasswordReqLower TINYINT(1) NOT NULL DEFAULT 0,
  PasswordReqNumber TINYINT(1) NOT NULL DEFAULT 0,
  PasswordReqSymbol TINYINT(1) NOT NULL DEFAULT 0,
  PasswordReqUpper TINYINT(1) NOT NULL DEFAULT 0,
  TwoFactorExpiryDays INT NULL,
  DownloadURL VARCHAR(500) NULL,
  WebApplicationHeaderBackColor VARCHAR(20) NULL,
  WebApplicationHeaderForeColor VARCHAR(20) NULL,
  WebApplicationBackColor VARCHAR(20) NULL,
  WebApplicationButtonBackColor VARCHAR(20) NULL,
  WebApplicationButtonForeColor VARCHAR(20) NULL,
  WebApplicationFilterBackColor VARCHAR(20) NULL,
  WebApplicationFilterForeColor VARCHAR(20) NULL,
  WebApplicationForeColor VARCHAR(20) NULL,
  WebApplicationReadOnlyColor VARCHAR(20) NULL,
  WebApplicationMenuBackColor VARCHAR(20) NULL,
  WebApplicationMenuForeColor VARCHAR(20) NULL,
  ElevatedAzureLevelName VARCHAR(50) NULL,
  SQLTimeoutAlertDateTime DATETIME NULL,
  SQLTimeoutAlertThreshold INT NOT NULL DEFAULT 5
);

CREATE TABLE ConfigSMSAlertRecipient (
  ConfigSMSAlertRecipientID INT AUTO_INCREMENT PRIMARY KEY,
  DisplayName VARCHAR(100) NOT NULL,
  EmailAddress VARCHAR(255) NOT NULL
);

CREATE TABLE CurrentVersion (
  MajorVersion INT NOT NULL,
  MinorVersion INT NOT NULL,
  BuildVersion INT NOT NULL,
  UpdatedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (MajorVersion, MinorVersion)
);

CREATE TABLE DBProcData (
  ProcID INT PRIMARY KEY,
  ProcName VARCHAR(128) NOT NULL,
  QueryTimeout INT NULL,
  CacheExpiryMins INT NULL,
  MaxRows INT NULL
);

CREATE TABLE DBWebCacheExpiry (
  ProcID INT PRIMARY KEY,
  AddedDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE DayOfWeek (
  DayOfWeekID INT PRIMARY KEY,
  DayOfWeekName VARCHAR(20) NOT NULL,
  SortOrder INT NOT NULL
);

CREATE TABLE HourOfDay (
  HourOfDay INT PRIMARY KEY
);

CREATE TABLE OperationType (
  OperationTypeID INT PRIMARY KEY,
  OperationTypeName VARCHAR(100) NOT NULL
);

CREATE TABLE OperationSubType (
  OperationSubTypeID INT PRIMARY KEY,
  OperationSubTypeName VARCHAR(100) NOT NULL,
  OperationTypeID INT NOT NULL,
  CONSTRAINT FK_OperationSubType_Type FOREIGN KEY (OperationTypeID) REFERENCES OperationType (OperationTypeID)
);

CREATE TABLE DBScheduler (
  SchedulerID INT AUTO_INCREMENT PRIMARY KEY,
  SchedulerServerName VARCHAR(100) NOT NULL,
  DatabaseID INT NULL,
  DatabaseName VARCHAR(100) NOT NULL,
  DatabaseServerName VARCHAR(100) NOT NULL
);

CREATE TABLE DBSchedule (
  ScheduleID INT AUTO_INCREMENT PRIMARY KEY,
  ScheduleName VARCHAR(100) NOT NULL,
  SchedulerID INT NOT NULL,
  MasterScheduleID INT NULL,
  IsCancelOnError TINYINT(1) NOT NULL DEFAULT 0,
  CONSTRAINT FK_DBSchedule_Scheduler FOREIGN KEY (SchedulerID) REFERENCES DBScheduler (SchedulerID)
);

CREATE TABLE DBScheduleJob (
  JobID INT AUTO_INCREMENT PRIMARY KEY,
  JobDefID INT NOT NULL,
  JobName VARCHAR(200) NOT NULL,
  JobDisplayName VARCHAR(200) NOT NULL,
  AdminName VARCHAR(200) NOT NULL,
  DisplayName VARCHAR(200) NULL,
  OperationTypeID INT NOT NULL,
  OperationSubTypeID INT NOT NULL,
  ProcName VARCHAR(128) NULL,
  ParameterText TEXT NULL,
  SchedulerID INT NULL,
  ScheduleID INT NULL,
  JobDatabaseID INT NULL,
  HasEventLog TINYINT(1) NOT NULL DEFAULT 1,
  IsImmediate TINYINT(1) NOT NULL DEFAULT 0,
  IsNotifyAlertEmail TINYINT(1) NOT NULL DEFAULT 1,
  IsNotifyUserEmail TINYINT(1) NOT NULL DEFAULT 0,
  RequestedByUID INT NULL,
  RequestedDateTime DATETIME NULL,
  BackupFileFolder VARCHAR(500) NULL,
  BackupContainerName VARCHAR(100) NULL,
  BackupRetentionDays INT NULL,
  FromServerName VARCHAR(100) NULL,
  FromServerShortName VARCHAR(50) NULL,
  FromDatabaseName VARCHAR(100) NULL,
  ToServerName VARCHAR(100) NULL,
  ToServerShortName VARCHAR(50) NULL,
  ToDatabaseName VARCHAR(100) NULL,
  IsFromAzure TINYINT(1) NOT NULL DEFAULT 0,
  IsToAzure TINYINT(1) NOT NULL DEFAULT 0,
  IsLiveServer TINYINT(1) NOT NULL DEFAULT 0,
  IsToDevDatabase TINYINT(1) NOT NULL DEFAULT 0,
  BlackoutTimeFrom TIME NULL,
  BlackoutTimeTo TIME NULL,
  CONSTRAINT FK_DBScheduleJob_SubType FOREIGN KEY (OperationSubTypeID) REFERENCES OperationSubType (OperationSubTypeID),
  CONSTRAINT FK_DBScheduleJob_Scheduler FOREIGN KEY (SchedulerID) REFERENCES DBScheduler (SchedulerID)
);

CREATE TABLE DBScheduleJobTable (
  JobTableID INT AUTO_INCREMENT PRIMARY KEY,
  JobID INT NOT NULL,
  TableName VARCHAR(128) NOT NULL,
  CONSTRAINT FK_DBScheduleJobTable_Job FOREIGN KEY (JobID) REFERENCES DBScheduleJob (JobID) ON DELETE CASCADE
);

CREATE TABLE EventStatus (
  EventStatusID INT PRIMARY KEY,
  EventStatusName VARCHAR(50) NOT NULL,
  AdminName VARCHAR(50) NOT NULL,
  SortOrder INT NOT NULL,
  TrafficLightID INT NULL
);

CREATE TABLE EventLog (
  EventLogID INT AUTO_INCREMENT PRIMARY KEY,
  EventName VARCHAR(200) NULL,
  EventTypeID INT NULL,
  JobID INT NULL,
  ScheduleID INT NULL,
  SchedulerID INT NULL,
  ScheduleDateTime DATETIME NULL,
  UserName VARCHAR(100) NULL,
  EventStatusID INT NOT NULL,
  StartDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  EndDateTime DATETIME NULL,
  Notes MEDIUMTEXT NULL,
  IsCriticalError TINYINT(1) NOT NULL DEFAULT 0,
  HasNotificationEmailFailure TINYINT(1) NOT NULL DEFAULT 0,
  CONSTRAINT FK_EventLog_Status FOREIGN KEY (EventStatusID) REFERENCES EventStatus (EventStatusID)
);

CREATE TABLE ErrorType (
  ErrorTypeID INT PRIMARY KEY,
  ErrorTypeName VARCHAR(100) NOT NULL,
  AdminName VARCHAR(100) NOT NULL,
  IsError TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE ErrorLog (
  ErrorLogID INT AUTO_INCREMENT PRIMARY KEY,
  ErrorDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ErrorNo INT NULL,
  ErrorText MEDIUMTEXT NULL,
  ErrorTypeID INT NOT NULL,
  EventName VARCHAR(500) NULL,
  ExecutionTime INT NULL,
  ParameterText MEDIUMTEXT NULL,
  UserName VARCHAR(100) NULL,
  WebUserName VARCHAR(100) NULL,
  MajorVersion INT NULL,
  MinorVersion INT NULL,
  BuildVersion INT NULL,
  IsRetried TINYINT(1) NOT NULL DEFAULT 0,
  CONSTRAINT FK_ErrorLog_Type FOREIGN KEY (ErrorTypeID) REFERENCES ErrorType (ErrorTypeID)
);

CREATE TABLE RemoteServerType (
  ServerTypeID INT PRIMARY KEY,
  ServerTypeName VARCHAR(50) NOT NULL,
  AdminName VARCHAR(50) NOT NULL,
  SeparatorChar VARCHAR(1) NULL
);

CREATE TABLE RemoteServer (
  RemoteServerID INT AUTO_INCREMENT PRIMARY KEY,
  AdminName VARCHAR(100) NOT NULL,
  DisplayName VARCHAR(100) NULL,
  EmailSignature TEXT NULL,
  IsSecure TINYINT(1) NOT NULL DEFAULT 0,
  IsAutoDelete TINYINT(1) NOT NULL DEFAULT 0,
  LoginPassword VARCHAR(500) NULL,
  Port INT NULL,
  RootFolder VARCHAR(500) NULL,
  ServerName VARCHAR(500) NULL,
  ServerTypeID INT NOT NULL,
  UNCFolder VARCHAR(500) NULL,
  UserName VARCHAR(255) NULL,
  CONSTRAINT FK_RemoteServer_Type FOREIGN KEY (ServerTypeID) REFERENCES RemoteServerType (ServerTypeID)
);
