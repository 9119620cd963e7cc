-- System domain procedures.
DELIMITER //

-- Settings ------------------------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetConfig(IN ConfigID INT)
BEGIN
  SELECT c.ConfigID, c.AppID, c.AppNamespace, c.DatabaseID, c.AlertEmailAddress, c.CCEmailAddress, c.TestEmailAddress,
         c.ApplicationColor, c.ApplicationImage, c.ReportImage, c.AdditionalReportImage, c.WebImage, c.WebImageSmall, c.WebIcon,
         c.BackupDateTime, c.BackupFileFolder, c.BackupMaxNoOfUpload, c.BCPRoot, c.BlobStorageRemoteServerID,
         c.SecurityRemoteServerID, c.WebRemoteServerID, c.CompanyAddressDetails, c.CompanyContactDetails, c.CompanyFooter,
         c.DefaultSignature, c.JobFooterText, c.QuoteFooterText, c.CurrentDateTime, c.DeploymentDateTime, c.InitialJobNo,
         c.InitialPurchaseOrderNo, c.IsDeploymentInProgress, c.IsSecurityRefresh, c.IsWebsiteActionNotification,
         c.IsWebsiteOffline, c.IsAutoLogOut, c.MaxInactivityMins, c.PasswordExpiryDays, c.PasswordExpiryNotifyDays,
         c.PasswordMaxChangesPerDay, c.PasswordMaxLength, c.PasswordMinLength, c.PasswordReqLower, c.PasswordReqNumber,
         c.PasswordReqSymbol, c.PasswordReqUpper, c.TwoFactorExpiryDays, c.DownloadURL,
         c.WebApplicationHeaderBackColor, c.WebApplicationHeaderForeColor, c.WebApplicationBackColor,
         c.WebApplicationButtonBackColor, c.WebApplicationButtonForeColor, c.WebApplicationFilterBackColor,
         c.WebApplicationFilterForeColor, c.WebApplicationForeColor, c.WebApplicationReadOnlyColor,
         c.WebApplicationMenuBackColor, c.WebApplicationMenuForeColor, c.ElevatedAzureLevelName
  FROM Config c
  WHERE (ConfigID IS NULL OR c.ConfigID = ConfigID);
END//

-- CurrentDateTime is the row version: the value read must still be the stored one.
CREATE PROCEDURE usp_System_SaveConfig(IN CCEmailAddress VARCHAR(255), IN CompanyAddressDetails TEXT, IN CompanyContactDetails TEXT,
  IN CompanyFooter TEXT, INOUT ConfigID INT, IN CurrentDateTime DATETIME, IN DefaultSignature TEXT, IN JobFooterText TEXT,
  IN QuoteFooterText TEXT, IN TestEmailAddress VARCHAR(255))
BEGIN
  IF COALESCE(ConfigID, 0) = 0 THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The settings record is required';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM Config c WHERE c.ConfigID = ConfigID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The settings record was not found';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM Config c WHERE c.ConfigID = ConfigID AND c.CurrentDateTime <=> CurrentDateTime) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This record has been updated by another user';
  END IF;
  UPDATE Config c SET c.CCEmailAddress = CCEmailAddress, c.CompanyAddressDetails = CompanyAddressDetails,
         c.CompanyContactDetails = CompanyContactDetails, c.CompanyFooter = CompanyFooter,
         c.CurrentDateTime = NOW(), c.DefaultSignature = DefaultSignature, c.JobFooterText = JobFooterText,
         c.QuoteFooterText = QuoteFooterText, c.TestEmailAddress = TestEmailAddress
  WHERE c.ConfigID = ConfigID;
END//

CREATE PROCEDURE usp_System_GetConfig_Deployment()
BEGIN
  SELECT c.DatabaseID, c.DeploymentDateTime, c.IsDeploymentInProgress, c.IsWebCacheExpiry, c.IsWebsiteOffline
  FROM Config c ORDER BY c.ConfigID LIMIT 1;
END//

CREATE PROCEDURE usp_System_GetConfig_SMSAlertRecipientList()
BEGIN
  SELECT r.DisplayName, r.EmailAddress FROM ConfigSMSAlertRecipient r ORDER BY r.DisplayName;
END//

CREATE PROCEDURE usp_System_ProcessConfig_SetIsDeploymentInProgress()
BEGIN
  UPDATE Config SET IsDeploymentInProgress = 1, DeploymentDateTime = NOW();
END//

CREATE PROCEDURE usp_System_ProcessConfig_ReSetIsDeploymentInProgress()
BEGIN
  UPDATE Config SET IsDeploymentInProgress = 0;
END//

-- Raises the security-refresh flag; the security refresh job runs while it is set.
CREATE PROCEDURE usp_ProcessConfig_IsSecurityRefresh()
BEGIN
  UPDATE Config SET IsSecurityRefresh = 1;
END//

CREATE PROCEDURE usp_ProcessConfig_IsWebsiteActionNotification(IN IsWebsiteActionNotification TINYINT(1))
BEGIN
  UPDATE Config c SET c.IsWebsiteActionNotification = COALESCE(IsWebsiteActionNotification, 0);
END//

CREATE PROCEDURE usp_System_ProcessConfig_IsWebsiteActionNotification()
BEGIN
  UPDATE Config SET IsWebsiteActionNotification = 0;
END//

-- Versions, dates, server -----------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetCurrentVersion()
BEGIN
  SELECT v.MajorVersion, v.MinorVersion, v.BuildVersion FROM CurrentVersion v
  ORDER BY v.MajorVersion DESC, v.MinorVersion DESC LIMIT 1;
END//

CREATE PROCEDURE usp_System_SaveCurrentVersion(IN BuildVersion INT, INOUT MajorVersion INT, IN MinorVersion INT)
BEGIN
  IF MajorVersion IS NULL OR MinorVersion IS NULL OR BuildVersion IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The version numbers are required';
  END IF;
  INSERT INTO CurrentVersion (MajorVersion, MinorVersion, BuildVersion, UpdatedDateTime)
  VALUES (MajorVersion, MinorVersion, BuildVersion, NOW())
  ON DUPLICATE KEY UPDATE BuildVersion = VALUES(BuildVersion), UpdatedDateTime = NOW();
END//

CREATE PROCEDURE usp_System_GetSysDate()
BEGIN
  SELECT CURDATE() AS SysDate;
END//

CREATE PROCEDURE usp_System_GetSysDateTime()
BEGIN
  SELECT NOW() AS SysDateTime;
END//

CREATE PROCEDURE usp_System_GetLocalDateTime()
BEGIN
  SELECT NOW() AS LocalDateTime;
END//

CREATE PROCEDURE usp_System_GetServerEdition()
BEGIN
  SELECT CAST(CONCAT('MariaDB ', VERSION()) AS CHAR(200)) AS ServerEdition;
END//

CREATE PROCEDURE usp_System_GetDBProcData(IN ProcID INT)
BEGIN
  SELECT d.ProcID, d.QueryTimeout, d.CacheExpiryMins, d.MaxRows FROM DBProcData d
  WHERE (ProcID IS NULL OR d.ProcID = ProcID);
END//

CREATE PROCEDURE usp_System_GetDBWebCacheExpiry()
BEGIN
  SELECT w.ProcID FROM DBWebCacheExpiry w ORDER BY w.ProcID;
END//

CREATE PROCEDURE usp_System_SaveDBWebCacheExpiry(INOUT ProcID INT)
BEGIN
  IF ProcID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The procedure is required';
  END IF;
  INSERT IGNORE INTO DBWebCacheExpiry (ProcID) VALUES (ProcID);
  UPDATE Config SET IsWebCacheExpiry = 1;
END//

CREATE PROCEDURE usp_System_DeleteDBWebCacheExpiry()
BEGIN
  DELETE FROM DBWebCacheExpiry;
  UPDATE Config SET IsWebCacheExpiry = 0;
END//

CREATE PROCEDURE usp_System_GetDayOfWeek()
BEGIN
  SELECT d.DayOfWeekID, d.DayOfWeekName, d.SortOrder FROM DayOfWeek d ORDER BY d.SortOrder;
END//

CREATE PROCEDURE usp_System_GetHourOfDay()
BEGIN
  SELECT h.HourOfDay FROM HourOfDay h ORDER BY h.HourOfDay;
END//

CREATE PROCEDURE usp_System_GetTrafficLight(IN TrafficLightID INT)
BEGIN
  SELECT t.TrafficLightID, t.TrafficLightName, t.AdminName, t.BackColorHex, t.ForeColorHex,
         fn_Bit(t.TrafficLightID = 1) AS IsGreen, fn_Bit(t.TrafficLightID = 2) AS IsAmber, fn_Bit(t.TrafficLightID = 3) AS IsRed,
         fn_Bit(t.TrafficLightID = 4) AS IsBlue, fn_Bit(t.TrafficLightID = 5) AS IsYellow, fn_Bit(t.TrafficLightID = 6) AS IsWhite,
         fn_Bit(t.TrafficLightID = 7) AS IsGrey, fn_Bit(t.TrafficLightID = 8) AS IsDarkGrey, fn_Bit(t.TrafficLightID = 9) AS IsPurple,
         fn_Bit(t.TrafficLightID = 10) AS IsBrown, fn_Bit(t.TrafficLightID = 11) AS IsBlack, fn_Bit(t.TrafficLightID = 12) AS IsGreyedOut,
         fn_Bit(t.TrafficLightID = 13) AS IsCyan, fn_Bit(t.TrafficLightID = 14) AS IsLightPurple, fn_Bit(t.TrafficLightID = 15) AS IsDarkBlue
  FROM TrafficLight t
  WHERE (TrafficLightID IS NULL OR t.TrafficLightID = TrafficLightID)
  ORDER BY t.TrafficLightID;
END//

-- Remote servers ------------------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetRemoteServerType()
BEGIN
  SELECT t.ServerTypeID, t.ServerTypeName, t.AdminName, t.SeparatorChar,
         fn_Bit(t.ServerTypeID IN (1, 2)) AS IsFileServer, fn_Bit(t.ServerTypeID = 3) AS IsMailServer,
         fn_Bit(t.ServerTypeID = 2) AS IsBlob, fn_Bit(t.ServerTypeID = 3) AS IsEmail, fn_Bit(t.ServerTypeID = 1) AS IsFTP
  FROM RemoteServerType t ORDER BY t.ServerTypeName;
END//

CREATE PROCEDURE usp_System_GetRemoteServer(IN RemoteServerID INT, IN ServerTypeID INT)
BEGIN
  SELECT s.RemoteServerID, s.AdminName, s.DisplayName, s.EmailSignature, s.IsSecure, s.IsAutoDelete, s.LoginPassword, s.Port,
         s.RootFolder, s.ServerName, s.ServerTypeID, t.ServerTypeName, s.UNCFolder, s.UserName,
         c.AlertEmailAddress, c.TestEmailAddress
  FROM RemoteServer s
  JOIN RemoteServerType t ON t.ServerTypeID = s.ServerTypeID
  LEFT JOIN Config c ON c.ConfigID = (SELECT MIN(ConfigID) FROM Config)
  WHERE (RemoteServerID IS NULL OR s.RemoteServerID = RemoteServerID)
    AND (ServerTypeID IS NULL OR s.ServerTypeID = ServerTypeID)
  ORDER BY s.AdminName;
END//

CREATE PROCEDURE usp_System_SaveRemoteServer(IN AdminName VARCHAR(100), IN DisplayName VARCHAR(100), IN EmailSignature TEXT,
  IN IsSecure TINYINT(1), IN LoginPassword VARCHAR(500), IN Port INT, INOUT RemoteServerID INT, IN RootFolder VARCHAR(500),
  IN ServerName VARCHAR(500), IN ServerTypeID INT, IN UNCFolder VARCHAR(500), IN UserName VARCHAR(255))
BEGIN
  IF AdminName IS NULL OR TRIM(AdminName) = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Admin Name is required';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM RemoteServerType t WHERE t.ServerTypeID = ServerTypeID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The Server Type is required';
  END IF;
  IF COALESCE(RemoteServerID, 0) = 0 THEN
    INSERT INTO RemoteServer (AdminName, DisplayName, EmailSignature, IsSecure, LoginPassword, Port, RootFolder, ServerName,
                              ServerTypeID, UNCFolder, UserName)
    VALUES (AdminName, DisplayName, EmailSignature, COALESCE(IsSecure, 0), LoginPassword, Port, RootFolder, ServerName,
            ServerTypeID, UNCFolder, UserName);
    SET RemoteServerID = LAST_INSERT_ID();
  ELSE
    UPDATE RemoteServer s SET s.AdminName = AdminName, s.DisplayName = DisplayName, s.EmailSignature = EmailSignature,
           s.IsSecure = COALESCE(IsSecure, 0), s.LoginPassword = LoginPassword, s.Port = Port, s.RootFolder = RootFolder,
           s.ServerName = ServerName, s.ServerTypeID = ServerTypeID, s.UNCFolder = UNCFolder, s.UserName = UserName
    WHERE s.RemoteServerID = RemoteServerID;
  END IF;
END//

CREATE PROCEDURE usp_System_DeleteRemoteServer(IN RemoteServerID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Config c WHERE RemoteServerID IN (c.BlobStorageRemoteServerID, c.SecurityRemoteServerID, c.WebRemoteServerID)) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This Remote Server is used by the settings and cannot be deleted';
  END IF;
  DELETE FROM RemoteServer WHERE RemoteServer.RemoteServerID = RemoteServerID;
END//

-- A script that sets the remote servers as they are here, to run on a copy of this database.
CREATE PROCEDURE usp_System_GetRemoteServer_UpdateScript()
BEGIN
  SELECT CONCAT('UPDATE RemoteServer SET ServerName = ', QUOTE(COALESCE(s.ServerName, '')), ', Port = ', COALESCE(s.Port, 'NULL'),
                ', UserName = ', QUOTE(COALESCE(s.UserName, '')), ', RootFolder = ', QUOTE(COALESCE(s.RootFolder, '')),
                ' WHERE RemoteServerID = ', s.RemoteServerID, ';') AS UpdateScript
  FROM RemoteServer s ORDER BY s.RemoteServerID;
END//

-- Schedules and jobs --------------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetDBScheduler_List()
BEGIN
  SELECT s.SchedulerID, s.SchedulerServerName, s.DatabaseID, s.DatabaseName, s.DatabaseServerName
  FROM DBScheduler s ORDER BY s.SchedulerServerName, s.DatabaseName;
END//

CREATE PROCEDURE usp_System_GetDBSchedule(IN ScheduleID INT, IN SchedulerID INT)
BEGIN
  SELECT s.ScheduleID, s.ScheduleName, s.SchedulerID, s.MasterScheduleID, s.IsCancelOnError
  FROM DBSchedule s
  WHERE (ScheduleID IS NULL OR s.ScheduleID = ScheduleID) AND (SchedulerID IS NULL OR s.SchedulerID = SchedulerID)
  ORDER BY s.ScheduleName;
END//

CREATE PROCEDURE usp_System_GetDBScheduleJob(IN HasEventLog TINYINT(1), IN JobDefID INT, IN JobID INT, IN SchedulerID INT)
BEGIN
  SELECT j.JobID, j.JobDefID, j.JobName, j.JobDisplayName, j.AdminName, j.DisplayName, c.AppID, c.AppNamespace,
         j.BackupContainerName, COALESCE(j.BackupFileFolder, c.BackupFileFolder) AS BackupFileFolder, j.BackupRetentionDays,
         j.FromDatabaseName, j.FromServerName, j.FromServerShortName, j.HasEventLog, j.IsFromAzure, j.IsImmediate,
         j.IsLiveServer, j.IsNotifyAlertEmail, j.IsNotifyUserEmail, j.IsToAzure, j.IsToDevDatabase,
         COALESCE(j.JobDatabaseID, c.DatabaseID) AS JobDatabaseID, j.OperationSubTypeID, st.OperationSubTypeName,
         j.OperationTypeID, ot.OperationTypeName, j.ParameterText, j.ProcName, u.EmailAddress AS RequestedByEmailAddress,
         j.RequestedByUID, j.RequestedDateTime, j.ToDatabaseName, j.ToServerName, j.ToServerShortName,
         u.DisplayName AS RequestedByUserDisplayName, j.BlackoutTimeFrom, j.BlackoutTimeTo, j.SchedulerID
  FROM DBScheduleJob j
  JOIN OperationSubType st ON st.OperationSubTypeID = j.OperationSubTypeID
  JOIN OperationType ot ON ot.OperationTypeID = j.OperationTypeID
  LEFT JOIN DBUser u ON u.DBUserID = j.RequestedByUID
  LEFT JOIN Config c ON c.ConfigID = (SELECT MIN(ConfigID) FROM Config)
  WHERE (COALESCE(HasEventLog, 0) = 0 OR j.HasEventLog = 1)
    AND (JobDefID IS NULL OR j.JobDefID = JobDefID)
    AND (JobID IS NULL OR j.JobID = JobID)
    AND (SchedulerID IS NULL OR j.SchedulerID = SchedulerID)
  ORDER BY j.JobDisplayName;
END//

CREATE PROCEDURE usp_System_GetDBScheduleJobTable(IN JobID INT)
BEGIN
  SELECT t.JobTableID, t.JobID, t.TableName FROM DBScheduleJobTable t
  WHERE (JobID IS NULL OR t.JobID = JobID) ORDER BY t.TableName;
END//

-- Asks the scheduler to run a job now: flags it immediate with the caller as requester.
CREATE PROCEDURE usp_System_ProcessDBSchedule_Immediate(IN JobDefID INT, IN ParameterText TEXT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM DBScheduleJob j WHERE j.JobDefID = JobDefID) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The job was not found';
  END IF;
  IF EXISTS (SELECT 1 FROM DBScheduleJob j WHERE j.JobDefID = JobDefID AND j.IsImmediate = 1) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*This job has already been requested';
  END IF;
  UPDATE DBScheduleJob j SET j.IsImmediate = 1, j.ParameterText = ParameterText, j.RequestedByUID = fn_CurrentDBUserID(),
         j.RequestedDateTime = NOW()
  WHERE j.JobDefID = JobDefID;
END//

CREATE PROCEDURE usp_System_ProcessDBScheduleJob_Reset(IN JobID INT)
BEGIN
  UPDATE DBScheduleJob j SET j.IsImmediate = 0, j.RequestedByUID = NULL, j.RequestedDateTime = NULL
  WHERE (JobID IS NULL OR j.JobID = JobID);
END//

-- Cancels one run of a schedule: logs it as cancelled so the scheduler skips it.
CREATE PROCEDURE usp_System_ProcessDBSchedule_Cancel(IN ScheduleDateTime DATETIME, IN ScheduleID INT)
BEGIN
  DECLARE vName VARCHAR(100); DECLARE vScheduler INT;
  SELECT s.ScheduleName, s.SchedulerID INTO vName, vScheduler FROM DBSchedule s WHERE s.ScheduleID = ScheduleID;
  IF vName IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The schedule was not found';
  END IF;
  UPDATE EventLog e SET e.EventStatusID = 4, e.EndDateTime = NOW()
  WHERE e.ScheduleID = ScheduleID AND e.ScheduleDateTime = ScheduleDateTime AND e.EventStatusID IN (1, 6);
  IF ROW_COUNT() = 0 THEN
    INSERT INTO EventLog (EventName, EventTypeID, ScheduleID, SchedulerID, ScheduleDateTime, UserName, EventStatusID, EndDateTime)
    VALUES (vName, 1, ScheduleID, vScheduler, ScheduleDateTime, fn_LoginName(), 4, NOW());
  END IF;
END//

-- Event log -----------------------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetEventStatus(IN EventStatusID INT, IN IsNotAllPending TINYINT(1))
BEGIN
  SELECT s.EventStatusID, s.EventStatusName, s.AdminName, s.SortOrder, fn_Bit(s.EventStatusID > 0) AS IsNotComposite,
         fn_Bit(s.EventStatusID = -1) AS IsAllNotCompleted, fn_Bit(s.EventStatusID = -2) AS IsAllPending,
         fn_Bit(s.EventStatusID <> -2) AS IsNotAllPending
  FROM EventStatus s
  WHERE (EventStatusID IS NULL OR s.EventStatusID = EventStatusID)
    AND (COALESCE(IsNotAllPending, 0) = 0 OR s.EventStatusID <> -2)
  ORDER BY s.SortOrder;
END//

CREATE PROCEDURE usp_System_GetEventLog(IN EventLogID INT)
BEGIN
  SELECT e.EventLogID, DATE(e.StartDateTime) AS EventDate, e.EventName,
         fn_Int(TIMESTAMPDIFF(SECOND, e.StartDateTime, COALESCE(e.EndDateTime, NOW()))) AS EventSeconds,
         e.EventStatusID, fn_Bit(e.ScheduleID IS NOT NULL) AS IsScheduled, j.JobDisplayName, e.JobID, e.Notes,
         e.ScheduleDateTime, e.ScheduleID, s.ScheduleName, e.SchedulerID, sc.SchedulerServerName, es.TrafficLightID,
         e.UserName, e.EndDateTime AS EndLocalDateTime, e.StartDateTime AS StartLocalDateTime,
         es.EventStatusName AS CompositeEventStatusName
  FROM EventLog e
  JOIN EventStatus es ON es.EventStatusID = e.EventStatusID
  LEFT JOIN DBScheduleJob j ON j.JobID = e.JobID
  LEFT JOIN DBSchedule s ON s.ScheduleID = e.ScheduleID
  LEFT JOIN DBScheduler sc ON sc.SchedulerID = e.SchedulerID
  WHERE (EventLogID IS NULL OR e.EventLogID = EventLogID)
  ORDER BY e.EventLogID DESC;
END//

CREATE PROCEDURE usp_System_GetEventLog_List(IN DBSearchText VARCHAR(255), IN EventDate DATE, IN FilterEventStatusID INT,
  IN IsScheduled TINYINT(1), IN JobID INT, IN ScheduleID INT, IN SchedulerID INT)
BEGIN
  SELECT e.EventLogID, DATE(e.StartDateTime) AS EventDate,
         fn_Int(TIMESTAMPDIFF(SECOND, e.StartDateTime, COALESCE(e.EndDateTime, NOW()))) AS EventSeconds,
         e.EventStatusID, FilterEventStatusID AS FilterEventStatusID, e.IsCriticalError,
         fn_Bit(e.EventStatusID <> 6) AS IsNotQueued, fn_Bit(e.EventStatusID = 6) AS IsQueued,
         fn_Bit(e.ScheduleID IS NOT NULL) AS IsScheduled, j.JobDisplayName, e.JobID, e.ScheduleDateTime, e.ScheduleID,
         s.ScheduleName, e.SchedulerID, sc.SchedulerServerName, es.SortOrder, es.TrafficLightID, e.UserName,
         fn_Bit(e.EventStatusID <> 2) AS IsAllNotCompleted, fn_Bit(e.EventStatusID IN (1, 6)) AS IsAllPending,
         e.EndDateTime AS EndLocalDateTime, e.StartDateTime AS StartLocalDateTime,
         es.EventStatusName AS CompositeEventStatusName
  FROM EventLog e
  JOIN EventStatus es ON es.EventStatusID = e.EventStatusID
  LEFT JOIN DBScheduleJob j ON j.JobID = e.JobID
  LEFT JOIN DBSchedule s ON s.ScheduleID = e.ScheduleID
  LEFT JOIN DBScheduler sc ON sc.SchedulerID = e.SchedulerID
  WHERE (DBSearchText IS NULL OR DBSearchText = '' OR e.EventName LIKE CONCAT('%', DBSearchText, '%')
         OR j.JobDisplayName LIKE CONCAT('%', DBSearchText, '%') OR e.Notes LIKE CONCAT('%', DBSearchText, '%'))
    AND (EventDate IS NULL OR DATE(e.StartDateTime) = EventDate)
    AND (FilterEventStatusID IS NULL
         OR (FilterEventStatusID = -2 AND e.EventStatusID IN (1, 6))
         OR (FilterEventStatusID = -1 AND e.EventStatusID <> 2)
         OR e.EventStatusID = FilterEventStatusID)
    AND (COALESCE(IsScheduled, 0) = 0 OR e.ScheduleID IS NOT NULL)
    AND (JobID IS NULL OR e.JobID = JobID)
    AND (ScheduleID IS NULL OR e.ScheduleID = ScheduleID)
    AND (SchedulerID IS NULL OR e.SchedulerID = SchedulerID)
  ORDER BY e.StartDateTime DESC, e.EventLogID DESC;
END//

CREATE PROCEDURE usp_System_GetEventLog_DeploymentList(IN SchedulerID INT)
BEGIN
  SELECT DISTINCT e.SchedulerID FROM EventLog e
  JOIN DBScheduleJob j ON j.JobID = e.JobID
  WHERE j.OperationTypeID = 3 AND e.EventStatusID IN (1, 6) AND (SchedulerID IS NULL OR e.SchedulerID = SchedulerID);
END//

CREATE PROCEDURE usp_System_SaveEventLog(INOUT EventLogID INT, IN EventName VARCHAR(200), IN JobID INT, IN ScheduleDateTime DATETIME,
  IN ScheduleID INT, IN SchedulerID INT, IN UserName VARCHAR(100), IN EventTypeID INT)
BEGIN
  IF COALESCE(EventLogID, 0) = 0 THEN
    INSERT INTO EventLog (EventName, JobID, ScheduleDateTime, ScheduleID, SchedulerID, UserName, EventTypeID, EventStatusID)
    VALUES (EventName, JobID, ScheduleDateTime, ScheduleID, SchedulerID, COALESCE(UserName, fn_LoginName()), EventTypeID, 1);
    SET EventLogID = LAST_INSERT_ID();
  ELSE
    UPDATE EventLog e SET e.EventName = EventName, e.JobID = JobID, e.ScheduleDateTime = ScheduleDateTime,
           e.ScheduleID = ScheduleID, e.SchedulerID = SchedulerID, e.UserName = COALESCE(UserName, e.UserName),
           e.EventTypeID = EventTypeID
    WHERE e.EventLogID = EventLogID;
  END IF;
END//

CREATE PROCEDURE usp_System_SaveEventLog_Notes(INOUT EventLogID INT, IN Notes MEDIUMTEXT)
BEGIN
  UPDATE EventLog e SET e.Notes = Notes WHERE e.EventLogID = EventLogID;
END//

CREATE PROCEDURE usp_System_ProcessEventLog_Complete(IN EventLogID INT, IN EventStatusID INT, IN IsCriticalError TINYINT(1),
  IN Notes MEDIUMTEXT, IN HasNotificationEmailFailure TINYINT(1))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM EventStatus s WHERE s.EventStatusID = EventStatusID AND s.EventStatusID > 0) THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The event status is not valid';
  END IF;
  UPDATE EventLog e SET e.EventStatusID = EventStatusID, e.IsCriticalError = COALESCE(IsCriticalError, 0),
         e.Notes = COALESCE(Notes, e.Notes), e.HasNotificationEmailFailure = COALESCE(HasNotificationEmailFailure, 0),
         e.EndDateTime = NOW()
  WHERE e.EventLogID = EventLogID;
  UPDATE DBScheduleJob j JOIN EventLog e ON e.JobID = j.JobID SET j.IsImmediate = 0
  WHERE e.EventLogID = EventLogID AND e.EventTypeID = 2;
END//

-- Events of a scheduler still in progress after a day are marked missing.
CREATE PROCEDURE usp_System_ProcessEventLog_AutoComplete(IN SchedulerID INT)
BEGIN
  UPDATE EventLog e SET e.EventStatusID = 5, e.EndDateTime = NOW()
  WHERE e.EventStatusID IN (1, 6) AND e.StartDateTime < NOW() - INTERVAL 1 DAY
    AND (SchedulerID IS NULL OR e.SchedulerID = SchedulerID);
END//

CREATE PROCEDURE usp_System_ProcessEventLog_Overnight()
BEGIN
  DECLARE vCount INT;
  DELETE FROM EventLog WHERE StartDateTime < NOW() - INTERVAL 90 DAY AND EventStatusID NOT IN (1, 6);
  SET vCount = ROW_COUNT();
  SET @msg = CONCAT(vCount, ' event log row(s) older than 90 days deleted');
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

-- Error log -----------------------------------------------------------------------------------

CREATE PROCEDURE usp_System_GetErrorType()
BEGIN
  SELECT t.ErrorTypeID, t.ErrorTypeName, t.AdminName, t.IsError,
         fn_Bit(t.ErrorTypeID = 13) AS IsDALExecution, fn_Bit(t.ErrorTypeID = 10) AS IsLoginValidation,
         fn_Bit(t.ErrorTypeID = 6) AS IsWebLogin, fn_Bit(t.ErrorTypeID IN (6, 10)) AS IsWebLoginOrLoginValidation,
         fn_Bit(t.ErrorTypeID = 1) AS IsSQLException, fn_Bit(t.ErrorTypeID = 2) AS IsSQLPerformance,
         fn_Bit(t.ErrorTypeID = 12) AS IsSQLRetrySuccess, fn_Bit(t.ErrorTypeID = 15) AS IsSQLTimeout
  FROM ErrorType t ORDER BY t.ErrorTypeName;
END//

CREATE PROCEDURE usp_System_GetErrorLog(IN DateFrom DATE, IN DateTo DATE, IN DBSearchText VARCHAR(255), IN ErrorLogID INT,
  IN ErrorNo INT, IN ErrorTypeID INT, IN IsError TINYINT(1), IN MajorVersion INT, IN MinorVersion INT, IN UserName VARCHAR(100),
  IN WebUserName VARCHAR(100))
BEGIN
  SELECT e.ErrorLogID, e.ErrorDateTime, e.ErrorNo, e.ErrorText, e.ErrorTypeID, t.ErrorTypeName, e.EventName, e.ExecutionTime,
         CONCAT_WS(' / ', e.UserName, e.WebUserName) AS FullUserName,
         CONCAT_WS('.', e.MajorVersion, e.MinorVersion, '0', e.BuildVersion) AS FullVersionNo,
         t.IsError, e.MajorVersion, e.MinorVersion, e.ParameterText, LEFT(e.ErrorText, 200) AS ShortErrorText,
         e.UserName, e.WebUserName
  FROM ErrorLog e JOIN ErrorType t ON t.ErrorTypeID = e.ErrorTypeID
  WHERE (ErrorLogID IS NULL OR e.ErrorLogID = ErrorLogID)
    AND (DateFrom IS NULL OR e.ErrorDateTime >= DateFrom)
    AND (DateTo IS NULL OR e.ErrorDateTime < DateTo + INTERVAL 1 DAY)
    AND (DBSearchText IS NULL OR DBSearchText = '' OR e.ErrorText LIKE CONCAT('%', DBSearchText, '%')
         OR e.EventName LIKE CONCAT('%', DBSearchText, '%') OR e.ParameterText LIKE CONCAT('%', DBSearchText, '%'))
    AND (ErrorNo IS NULL OR e.ErrorNo = ErrorNo)
    AND (ErrorTypeID IS NULL OR e.ErrorTypeID = ErrorTypeID)
    AND (COALESCE(IsError, 0) = 0 OR t.IsError = 1)
    AND (MajorVersion IS NULL OR e.MajorVersion = MajorVersion)
    AND (MinorVersion IS NULL OR e.MinorVersion = MinorVersion)
    AND (UserName IS NULL OR e.UserName = UserName)
    AND (WebUserName IS NULL OR e.WebUserName = WebUserName)
  ORDER BY e.ErrorDateTime DESC, e.ErrorLogID DESC;
END//

CREATE PROCEDURE usp_System_SaveErrorLog(INOUT ErrorLogID INT, IN ErrorNo INT, IN ErrorText MEDIUMTEXT, IN ErrorTypeID INT,
  IN EventName VARCHAR(500), IN ExecutionTime INT, IN ParameterText MEDIUMTEXT, IN WebUserName VARCHAR(100))
BEGIN
  DECLARE vMajor INT; DECLARE vMinor INT; DECLARE vBuild INT;
  SELECT v.MajorVersion, v.MinorVersion, v.BuildVersion INTO vMajor, vMinor, vBuild
  FROM CurrentVersion v ORDER BY v.MajorVersion DESC, v.MinorVersion DESC LIMIT 1;
  INSERT INTO ErrorLog (ErrorNo, ErrorText, ErrorTypeID, EventName, ExecutionTime, ParameterText, UserName, WebUserName,
                        MajorVersion, MinorVersion, BuildVersion)
  VALUES (ErrorNo, ErrorText, IF(EXISTS (SELECT 1 FROM ErrorType t WHERE t.ErrorTypeID = ErrorTypeID), ErrorTypeID, 4),
          EventName, ExecutionTime, ParameterText, fn_LoginName(), WebUserName, vMajor, vMinor, vBuild);
  SET ErrorLogID = LAST_INSERT_ID();
END//

-- Counts the SQL errors logged since the last retry and marks them as retried.
CREATE PROCEDURE usp_System_ProcessErrorLog_Retry()
BEGIN
  UPDATE ErrorLog SET IsRetried = 1 WHERE IsRetried = 0 AND ErrorTypeID IN (1, 15);
  SET @msg = CONCAT(ROW_COUNT(), ' SQL error(s) marked as retried');
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

CREATE PROCEDURE usp_System_ProcessErrorLog_Overnight()
BEGIN
  DELETE FROM ErrorLog WHERE ErrorDateTime < NOW() - INTERVAL 90 DAY;
  SET @msg = CONCAT(ROW_COUNT(), ' error log row(s) older than 90 days deleted');
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

-- One row describing the SQL time-outs since the last alert; IsAlert when they reach the threshold.
CREATE PROCEDURE usp_System_GetErrorLog_SQLTimeoutAlertText()
BEGIN
  DECLARE vFrom DATETIME; DECLARE vTo DATETIME DEFAULT NOW(); DECLARE vCount INT; DECLARE vThreshold INT;
  SELECT COALESCE(c.SQLTimeoutAlertDateTime, NOW() - INTERVAL 1 HOUR), c.SQLTimeoutAlertThreshold INTO vFrom, vThreshold
  FROM Config c ORDER BY c.ConfigID LIMIT 1;
  SELECT COUNT(*) INTO vCount FROM ErrorLog e WHERE e.ErrorTypeID = 15 AND e.ErrorDateTime >= vFrom AND e.ErrorDateTime < vTo;
  IF vCount >= vThreshold THEN
    UPDATE Config SET SQLTimeoutAlertDateTime = vTo;
  END IF;
  SELECT c.AlertEmailAddress, vFrom AS FromDateTime, vTo AS ToDateTime, fn_Bit(vCount >= vThreshold) AS IsAlert,
         fn_Bit(c.ElevatedAzureLevelName IS NOT NULL) AS IsAutoSQLTimeoutAzureLevel,
         CONCAT(vCount, ' SQL time-out(s) between ', DATE_FORMAT(vFrom, '%d/%m/%Y %H:%i'), ' and ', DATE_FORMAT(vTo, '%d/%m/%Y %H:%i')) AS TimeoutAlertText
  FROM Config c ORDER BY c.ConfigID LIMIT 1;
END//

CREATE PROCEDURE usp_System_GetErrorLog_SQLTimeoutList(IN FromDateTime DATETIME, IN ToDateTime DATETIME)
BEGIN
  SELECT CONCAT(COALESCE(e.EventName, '(none)'), ': ', COUNT(*)) AS EventNameCount
  FROM ErrorLog e
  WHERE e.ErrorTypeID = 15 AND (FromDateTime IS NULL OR e.ErrorDateTime >= FromDateTime)
    AND (ToDateTime IS NULL OR e.ErrorDateTime < ToDateTime)
  GROUP BY e.EventName
  ORDER BY COUNT(*) DESC;
END//

-- Overnight -----------------------------------------------------------------------------------

CREATE PROCEDURE usp_System_ProcessLoginSession_Overnight()
BEGIN
  UPDATE LoginSession SET HasExpired = 1, ExpiredDateTime = NOW() WHERE HasExpired = 0 AND AddedDateTime < NOW() - INTERVAL 1 DAY;
  DELETE FROM LoginSession WHERE AddedDateTime < NOW() - INTERVAL 90 DAY;
  DELETE FROM UnauthorisedSession WHERE LoginDateTime < NOW() - INTERVAL 90 DAY;
  SET @msg = 'Login sessions older than a day expired';
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

CREATE PROCEDURE usp_System_ProcessDBUser_ClearPasswordReset()
BEGIN
  UPDATE DBUser SET IsPasswordResetRequired = 0, PasswordResetRequestDateTime = NULL, VerifyCode = NULL
  WHERE IsPasswordResetRequired = 1 AND PasswordResetEmailSentDateTime < NOW() - INTERVAL 7 DAY;
END//

CREATE PROCEDURE usp_System_ProcessOvernight()
BEGIN
  CALL usp_System_ProcessLoginSession_Overnight();
  CALL usp_System_ProcessDBUser_ClearPasswordReset();
  CALL usp_System_ProcessEventLog_AutoComplete(NULL);
  DELETE FROM ErrorLog WHERE ErrorDateTime < NOW() - INTERVAL 90 DAY;
  DELETE FROM EventLog WHERE StartDateTime < NOW() - INTERVAL 90 DAY AND EventStatusID NOT IN (1, 6);
  CALL usp_ProcessMovement_PopulateCurrentStock(NULL, NULL, NULL, NULL, 1);
END//

-- Admin ---------------------------------------------------------------------------------------

-- Writes the data of every table of this database as SQL INSERT statements to one file on the
-- database server (the name given); the server's account must be able to write to its folder.
CREATE PROCEDURE usp_Admin_ProcessDatabaseBackup(IN DatabaseBackupFileName VARCHAR(1000))
BEGIN
  DECLARE vTable VARCHAR(128); DECLARE vCols LONGTEXT; DECLARE vSql LONGTEXT;
  DECLARE vDone INT DEFAULT 0;
  DECLARE cTables CURSOR FOR SELECT TABLE_NAME FROM information_schema.TABLES
    WHERE TABLE_SCHEMA = DATABASE() AND TABLE_TYPE = 'BASE TABLE' ORDER BY TABLE_NAME;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  IF DatabaseBackupFileName IS NULL OR DatabaseBackupFileName = '' THEN
    SIGNAL SQLSTATE '45000' SET MYSQL_ERRNO = 50000, MESSAGE_TEXT = '*The backup file name is required';
  END IF;
  SET SESSION group_concat_max_len = 1048576;
  OPEN cTables;
  l1: LOOP
    FETCH cTables INTO vTable;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SELECT GROUP_CONCAT(CONCAT('COALESCE(QUOTE(`', REPLACE(COLUMN_NAME, '`', '``'), '`), ''NULL'')') ORDER BY ORDINAL_POSITION SEPARATOR ', '','', ')
    INTO vCols FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = vTable;
    SET vSql = CONCAT_WS(' UNION ALL ', vSql, CONCAT('SELECT CONCAT(''INSERT INTO `', REPLACE(vTable, '`', '``'), '` VALUES ('', ', vCols,
                                                      ', '');'') AS Line FROM `', REPLACE(vTable, '`', '``'), '`'));
  END LOOP;
  CLOSE cTables;
  SET @sql = CONCAT('SELECT Line FROM (', vSql, ') AS d INTO OUTFILE ', QUOTE(DatabaseBackupFileName), ' FIELDS ESCAPED BY '''' LINES TERMINATED BY ''\n''');
  PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  UPDATE Config SET BackupDateTime = NOW();
END//

CREATE PROCEDURE usp_Admin_ProcessRefreshIndexes()
BEGIN
  DECLARE vTable VARCHAR(128);
  DECLARE vDone INT DEFAULT 0;
  DECLARE vCount INT DEFAULT 0;
  DECLARE cTables CURSOR FOR SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_TYPE = 'BASE TABLE';
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cTables;
  l1: LOOP
    FETCH cTables INTO vTable;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SET @sql = CONCAT('ANALYZE TABLE `', REPLACE(vTable, '`', '``'), '`');
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
    SET vCount = vCount + 1;
  END LOOP;
  CLOSE cTables;
  SET @msg = CONCAT(vCount, ' table(s) analysed');
  SIGNAL SQLSTATE '01000' SET MESSAGE_TEXT = @msg;
END//

-- Recompiles each view (CREATE OR REPLACE with its own definition).
CREATE PROCEDURE usp_Admin_ProcessRefreshViews()
BEGIN
  DECLARE vName VARCHAR(128); DECLARE vDef LONGTEXT;
  DECLARE vDone INT DEFAULT 0;
  DECLARE cViews CURSOR FOR SELECT TABLE_NAME, VIEW_DEFINITION FROM information_schema.VIEWS WHERE TABLE_SCHEMA = DATABASE();
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cViews;
  l1: LOOP
    FETCH cViews INTO vName, vDef;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SET @sql = CONCAT('CREATE OR REPLACE VIEW `', REPLACE(vName, '`', '``'), '` AS ', vDef);
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cViews;
END//

-- Drops the stored functions of this database that no procedure or function uses.
CREATE PROCEDURE usp_Admin_ProcessDropAllFunctions()
BEGIN
  DECLARE vName VARCHAR(128);
  DECLARE vDone INT DEFAULT 0;
  DECLARE cFunctions CURSOR FOR
    SELECT f.ROUTINE_NAME FROM information_schema.ROUTINES f
    WHERE f.ROUTINE_SCHEMA = DATABASE() AND f.ROUTINE_TYPE = 'FUNCTION'
      AND NOT EXISTS (SELECT 1 FROM information_schema.ROUTINES r
                      WHERE r.ROUTINE_SCHEMA = DATABASE() AND r.ROUTINE_NAME <> f.ROUTINE_NAME
                        AND r.ROUTINE_DEFINITION LIKE CONCAT('%', f.ROUTINE_NAME, '(%'));
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vDone = 1;
  OPEN cFunctions;
  l1: LOOP
    FETCH cFunctions INTO vName;
    IF vDone = 1 THEN LEAVE l1; END IF;
    SET @sql = CONCAT('DROP FUNCTION IF EXISTS `', REPLACE(vName, '`', '``'), '`');
    PREPARE stmt FROM @sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE cFunctions;
END//

DELIMITER ;
