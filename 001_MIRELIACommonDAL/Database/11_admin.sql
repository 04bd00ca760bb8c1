-- MIRELIA database, admin area: remote servers (the e-mail server the program and the jobs send
-- through), error types, the scheduled jobs (DBSchedule*) that JobManager reads, their event log,
-- and the database's version.

-- Tables --------------------------------------------------------------------------------------

-- Enums.RemoteServerType
CREATE TABLE RemoteServerType (
  RemoteServerTypeID   INT         NOT NULL PRIMARY KEY,
  RemoteServerTypeName VARCHAR(50) NOT NULL
);

-- Enums.RemoteServer names the rows the code reads by ID (1 = the main e-mail server).
-- AdminName is the server's name in the program; UserName is the account the program signs in
-- as (for e-mail, the sender's address); DisplayName the sender's name.
CREATE TABLE RemoteServer (
  RemoteServerID     INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RemoteServerTypeID INT          NOT NULL REFERENCES RemoteServerType (RemoteServerTypeID),
  AdminName          VARCHAR(100) NOT NULL,
  ServerName         VARCHAR(255) NOT NULL,
  Port               INT          NOT NULL,
  UserName           VARCHAR(255) NOT NULL,
  LoginPassword      VARCHAR(255) NULL,
  RootFolder         VARCHAR(500) NULL,
  UNCFolder          VARCHAR(500) NULL,
  DisplayName        VARCHAR(100) NULL,
  EmailSignature     TEXT         NULL,
  IsSecure           BOOLEAN      NOT NULL DEFAULT FALSE
);

-- Enums.ErrorType: the kinds of rows in ErrorLog (01_system.sql).
CREATE TABLE ErrorType (
  ErrorTypeID   INT         NOT NULL PRIMARY KEY,
  ErrorTypeName VARCHAR(50) NOT NULL
);

-- Enums.EventStatus and Enums.EventType: the outcome and the cause of a job's run.
CREATE TABLE EventStatus (
  EventStatusID   INT         NOT NULL PRIMARY KEY,
  EventStatusName VARCHAR(50) NOT NULL
);

CREATE TABLE EventType (
  EventTypeID   INT         NOT NULL PRIMARY KEY,
  EventTypeName VARCHAR(50) NOT NULL
);

-- The schedulers (the programs that run JobManager.Execute), the job definitions, the jobs
-- (Enums.DBScheduleJob; the columns are what JobManager and the jobs read from the row) and the
-- schedules that make a job due. A job whose BlockedUntilDateTime lies ahead is not run until
-- then.
CREATE TABLE DBScheduler (
  SchedulerID   INT          NOT NULL PRIMARY KEY,
  SchedulerName VARCHAR(100) NOT NULL,
  IsActive      BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE DBScheduleJobDef (
  JobDefID           INT          NOT NULL PRIMARY KEY,
  JobDefName         VARCHAR(100) NOT NULL,
  OperationTypeID    INT          NULL,
  OperationSubTypeID INT          NULL
);

CREATE TABLE DBScheduleJob (
  JobID                INT          NOT NULL PRIMARY KEY,
  JobDefID             INT          NULL REFERENCES DBScheduleJobDef (JobDefID),
  JobName              VARCHAR(200) NOT NULL,
  OperationTypeID      INT          NULL,
  OperationSubTypeID   INT          NULL,
  IsActive             BOOLEAN      NOT NULL DEFAULT TRUE,
  IsImmediate          BOOLEAN      NOT NULL DEFAULT FALSE,
  ParameterText        TEXT         NULL,
  RequestedByUID       INT          NULL,
  FromServerShortName  VARCHAR(100) NULL,
  FromDatabaseName     VARCHAR(128) NULL,
  ToDatabaseName       VARCHAR(128) NULL,
  BackupFileFolder     VARCHAR(500) NULL,
  BackupContainerName  VARCHAR(100) NULL,
  BackupRetentionDays  INT          NULL,
  BlockedUntilDateTime DATETIME     NULL
);

-- A schedule runs its job every IntervalMinutes from StartDateTime (or once, at StartDateTime,
-- when IntervalMinutes is NULL), optionally only on DayOfWeek (1 = Sunday) or at HourOfDay.
CREATE TABLE DBSchedule (
  ScheduleID           INT          NOT NULL PRIMARY KEY,
  ScheduleName         VARCHAR(100) NOT NULL,
  JobID                INT          NOT NULL REFERENCES DBScheduleJob (JobID),
  SchedulerID          INT          NULL REFERENCES DBScheduler (SchedulerID),
  IsActive             BOOLEAN      NOT NULL DEFAULT TRUE,
  StartDateTime        DATETIME     NULL,
  IntervalMinutes      INT          NULL,
  DayOfWeek            INT          NULL,
  HourOfDay            INT          NULL,
  LastScheduleDateTime DATETIME     NULL
);

-- One row per run of a job, written by JobExecution: in progress when it starts, completed with
-- its outcome when it ends.
CREATE TABLE EventLog (
  EventLogID       INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EventStatusID    INT          NOT NULL REFERENCES EventStatus (EventStatusID),
  EventTypeID      INT          NULL REFERENCES EventType (EventTypeID),
  JobID            INT          NULL,
  ParameterText    TEXT         NULL,
  RequestedByUID   INT          NULL,
  ScheduleDateTime DATETIME     NULL,
  ScheduleID       INT          NULL,
  SchedulerID      INT          NULL,
  SchedulerName    VARCHAR(100) NULL,
  ScheduleName     VARCHAR(100) NULL,
  StartDateTime    DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP,
  EndDateTime      DATETIME     NULL,
  JobErrorMessage  TEXT         NULL,
  Notes            TEXT         NULL
);

-- The database's version, one row per update applied; the newest is the current one.
CREATE TABLE CurrentVersion (
  CurrentVersionID INT         NOT NULL AUTO_INCREMENT PRIMARY KEY,
  VersionNumber    VARCHAR(50) NOT NULL,
  VersionDateTime  DATETIME    NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Seed rows -----------------------------------------------------------------------------------

INSERT INTO RemoteServerType (RemoteServerTypeID, RemoteServerTypeName) VALUES
(1, 'FTP'), (2, 'Blob'), (3, 'Email');

-- The main e-mail server: the SMTP sink on this machine.
INSERT INTO RemoteServer (RemoteServerID, RemoteServerTypeID, AdminName, ServerName, Port, UserName, DisplayName, IsSecure)
VALUES (1, 3, 'Main Email', '127.0.0.1', 2525, 'mirelia@localhost', 'MIRELIA', FALSE);

INSERT INTO ErrorType (ErrorTypeID, ErrorTypeName) VALUES
(1, 'SQL Exception'), (2, 'SQL Performance'), (4, 'Windows Unhandled Exception'), (5, 'Web Method Exception'),
(7, 'Login'), (8, 'Job Error'), (9, 'SQL Validation'), (10, 'Login Validation'), (11, 'Windows Handled Exception'),
(12, 'SQL Retry Success'), (13, 'DAL Error'), (14, 'DAL Validation'), (15, 'SQL Timeout'),
(16, 'Custom Method Data Error'), (17, 'Custom Method Unhandled Error'), (18, 'Custom Method Cache Item Error'),
(19, 'Screen Unhandled Exception'), (20, 'Screen Cache Item Error'), (21, 'Screen Data Error'),
(22, 'Screen Proc Result Error'), (23, 'Custom Method Proc Result Error'), (24, 'Missing Web UID'),
(25, 'Malware Identified'), (26, 'Security Issue'), (27, 'Web DAL Initialised'), (29, 'Screen Runtime Error'),
(30, 'File Management Error'), (31, 'Web Application Exception');

INSERT INTO EventStatus (EventStatusID, EventStatusName) VALUES
(1, 'In Progress'), (2, 'Completed'), (3, 'Aborted With Critical Error'), (4, 'Cancelled'), (5, 'Missing'),
(6, 'Queued'), (7, 'Completed With Warnings'), (8, 'Completed With Errors'), (9, 'Blocked'), (10, 'Blackout Time');

INSERT INTO EventType (EventTypeID, EventTypeName) VALUES
(1, 'Schedule'), (2, 'Immediate'), (3, 'Local'), (4, 'Flagged');

INSERT INTO CurrentVersion (VersionNumber) VALUES ('1.0.0');

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- The remote servers, all or one, or those of one type. TESTEMAILADDRESS is the options' test
-- address: while it is set, the e-mail helper sends there instead of to the recipients.
CREATE PROCEDURE usp_System_GetRemoteServer(IN RemoteServerID INT, IN RemoteServerTypeID INT)
BEGIN
  SELECT r.RemoteServerID AS REMOTESERVERID, r.RemoteServerTypeID AS REMOTESERVERTYPEID,
         t.RemoteServerTypeName AS REMOTESERVERTYPENAME, r.AdminName AS ADMINNAME, r.ServerName AS SERVERNAME,
         r.Port AS PORT, r.UserName AS USERNAME, r.LoginPassword AS LOGINPASSWORD, r.RootFolder AS ROOTFOLDER,
         r.UNCFolder AS UNCFOLDER, r.DisplayName AS DISPLAYNAME, r.EmailSignature AS EMAILSIGNATURE,
         r.IsSecure AS ISSECURE,
         (SELECT c.TestEmailAddress FROM Config c ORDER BY c.ConfigID LIMIT 1) AS TESTEMAILADDRESS
  FROM RemoteServer r
  JOIN RemoteServerType t ON t.RemoteServerTypeID = r.RemoteServerTypeID
  WHERE (RemoteServerID IS NULL OR r.RemoteServerID = RemoteServerID)
    AND (RemoteServerTypeID IS NULL OR r.RemoteServerTypeID = RemoteServerTypeID)
  ORDER BY r.AdminName;
END$$

CREATE PROCEDURE usp_System_SaveRemoteServer(IN AdminName VARCHAR(100), IN DisplayName VARCHAR(100),
  IN EmailSignature TEXT, IN IsSecure BOOLEAN, IN LoginPassword VARCHAR(255), IN Port INT, INOUT RemoteServerID INT,
  IN RemoteServerTypeID INT, IN RootFolder VARCHAR(500), IN ServerName VARCHAR(255), IN UNCFolder VARCHAR(500),
  IN UserName VARCHAR(255))
BEGIN
  IF RemoteServerTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select the Server Type.';
  END IF;
  IF NULLIF(TRIM(AdminName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Admin Name.';
  END IF;
  IF NULLIF(TRIM(ServerName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Server Name.';
  END IF;
  IF Port IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Port.';
  END IF;
  IF NULLIF(TRIM(UserName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the User Name.';
  END IF;
  IF RemoteServerID IS NULL THEN
    INSERT INTO RemoteServer (RemoteServerTypeID, AdminName, ServerName, Port, UserName, LoginPassword, RootFolder,
                              UNCFolder, DisplayName, EmailSignature, IsSecure)
    VALUES (RemoteServerTypeID, TRIM(AdminName), TRIM(ServerName), Port, TRIM(UserName), LoginPassword, RootFolder,
            UNCFolder, DisplayName, EmailSignature, IFNULL(IsSecure, FALSE));
    SET RemoteServerID = LAST_INSERT_ID();
  ELSE
    UPDATE RemoteServer r
    SET r.ServerName = TRIM(ServerName), r.Port = Port, r.UserName = TRIM(UserName), r.LoginPassword = LoginPassword,
        r.RootFolder = RootFolder, r.UNCFolder = UNCFolder, r.DisplayName = DisplayName,
        r.EmailSignature = EmailSignature, r.IsSecure = IFNULL(IsSecure, FALSE)
    WHERE r.RemoteServerID = RemoteServerID;
  END IF;
END$$

CREATE PROCEDURE usp_System_GetRemoteServerType()
BEGIN
  SELECT t.RemoteServerTypeID AS REMOTESERVERTYPEID, t.RemoteServerTypeName AS REMOTESERVERTYPENAME
  FROM RemoteServerType t
  ORDER BY t.RemoteServerTypeName;
END$$

CREATE PROCEDURE usp_System_GetErrorType()
BEGIN
  SELECT t.ErrorTypeID AS ERRORTYPEID, t.ErrorTypeName AS ERRORTYPENAME
  FROM ErrorType t
  ORDER BY t.ErrorTypeName;
END$$

-- The error log, newest first: one entry, or those of a type logged between two dates.
CREATE PROCEDURE usp_System_GetErrorLog(IN ErrorLogID INT, IN ErrorTypeID INT, IN FromDate DATE, IN ToDate DATE)
BEGIN
  SELECT e.ErrorLogID AS ERRORLOGID, e.ErrorDateTime AS ERRORDATETIME, e.ErrorTypeID AS ERRORTYPEID,
         t.ErrorTypeName AS ERRORTYPENAME, e.EventName AS EVENTNAME, e.LoginName AS LOGINNAME,
         e.UserErrorMessage AS USERERRORMESSAGE, e.ErrorMessage AS ERRORMESSAGE, e.Details AS DETAILS,
         e.ExceptionText AS EXCEPTIONTEXT, e.ErrorNumber AS ERRORNUMBER, e.RowCount AS `ROWCOUNT`,
         e.ExecutionTime AS EXECUTIONTIME, e.ParameterText AS PARAMETERTEXT, e.MachineName AS MACHINENAME
  FROM ErrorLog e
  LEFT JOIN ErrorType t ON t.ErrorTypeID = e.ErrorTypeID
  WHERE (ErrorLogID IS NULL OR e.ErrorLogID = ErrorLogID)
    AND (ErrorTypeID IS NULL OR e.ErrorTypeID = ErrorTypeID)
    AND (FromDate IS NULL OR e.ErrorDateTime >= FromDate)
    AND (ToDate IS NULL OR e.ErrorDateTime < DATE_ADD(ToDate, INTERVAL 1 DAY))
  ORDER BY e.ErrorLogID DESC;
END$$

CREATE PROCEDURE usp_System_GetEventStatus()
BEGIN
  SELECT s.EventStatusID AS EVENTSTATUSID, s.EventStatusName AS EVENTSTATUSNAME
  FROM EventStatus s
  ORDER BY s.EventStatusID;
END$$

-- IsActive True = active jobs only.
CREATE PROCEDURE usp_System_GetDBScheduleJob(IN IsActive BOOLEAN, IN JobDefID INT, IN JobID INT, IN OperationSubTypeID INT)
BEGIN
  SELECT j.JobID AS JOBID, j.JobDefID AS JOBDEFID, j.JobName AS JOBNAME, j.OperationTypeID AS OPERATIONTYPEID,
         j.OperationSubTypeID AS OPERATIONSUBTYPEID, j.IsActive AS ISACTIVE, j.IsImmediate AS ISIMMEDIATE,
         j.ParameterText AS PARAMETERTEXT, j.RequestedByUID AS REQUESTEDBYUID,
         j.FromServerShortName AS FROMSERVERSHORTNAME, j.FromDatabaseName AS FROMDATABASENAME,
         j.ToDatabaseName AS TODATABASENAME, j.BackupFileFolder AS BACKUPFILEFOLDER,
         j.BackupContainerName AS BACKUPCONTAINERNAME, j.BackupRetentionDays AS BACKUPRETENTIONDAYS,
         j.BlockedUntilDateTime AS BLOCKEDUNTILDATETIME
  FROM DBScheduleJob j
  WHERE (NOT IFNULL(IsActive, FALSE) OR j.IsActive)
    AND (JobDefID IS NULL OR j.JobDefID = JobDefID)
    AND (JobID IS NULL OR j.JobID = JobID)
    AND (OperationSubTypeID IS NULL OR j.OperationSubTypeID = OperationSubTypeID)
  ORDER BY j.JobName;
END$$

-- Lets the job run again at once: its scheduler skips a job while BlockedUntilDateTime lies ahead.
CREATE PROCEDURE usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime(IN JobID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM DBScheduleJob j WHERE j.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The scheduled job could not be found.';
  END IF;
  UPDATE DBScheduleJob j SET j.BlockedUntilDateTime = NULL WHERE j.JobID = JobID;
END$$

-- Puts the job back to its scheduled state: a pending immediate request and its parameters are
-- dropped, the block is lifted, and runs left in progress (or queued) are closed as cancelled.
CREATE PROCEDURE usp_System_ProcessDBScheduleJob_Reset(IN JobID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM DBScheduleJob j WHERE j.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The scheduled job could not be found.';
  END IF;
  UPDATE DBScheduleJob j
  SET j.IsImmediate = FALSE, j.RequestedByUID = NULL, j.ParameterText = NULL, j.BlockedUntilDateTime = NULL
  WHERE j.JobID = JobID;
  UPDATE EventLog e
  SET e.EventStatusID = 4, e.EndDateTime = NOW()
  WHERE e.JobID = JobID AND e.EventStatusID IN (1, 6);
END$$

-- What JobExecution writes when a run starts (a new row, in progress) ...
CREATE PROCEDURE usp_System_SaveEventLog(INOUT EventLogID INT, IN EventStatusID INT, IN EventTypeID INT, IN JobID INT,
  IN ParameterText TEXT, IN RequestedByUID INT, IN ScheduleDateTime DATETIME, IN ScheduleID INT, IN SchedulerID INT,
  IN SchedulerName VARCHAR(100), IN ScheduleName VARCHAR(100))
BEGIN
  IF EventLogID IS NULL THEN
    INSERT INTO EventLog (EventStatusID, EventTypeID, JobID, ParameterText, RequestedByUID, ScheduleDateTime, ScheduleID,
                          SchedulerID, SchedulerName, ScheduleName)
    VALUES (EventStatusID, EventTypeID, JobID, ParameterText, RequestedByUID, ScheduleDateTime, ScheduleID,
            SchedulerID, SchedulerName, ScheduleName);
    SET EventLogID = LAST_INSERT_ID();
  ELSE
    UPDATE EventLog e
    SET e.EventStatusID = EventStatusID, e.EventTypeID = EventTypeID, e.JobID = JobID, e.ParameterText = ParameterText,
        e.RequestedByUID = RequestedByUID, e.ScheduleDateTime = ScheduleDateTime, e.ScheduleID = ScheduleID,
        e.SchedulerID = SchedulerID, e.SchedulerName = SchedulerName, e.ScheduleName = ScheduleName
    WHERE e.EventLogID = EventLogID;
  END IF;
END$$

-- ... and when it ends (its outcome and error text).
CREATE PROCEDURE usp_System_ProcessEventLog_Complete(IN EventLogID INT, IN EventStatusID INT, IN JobErrorMessage TEXT)
BEGIN
  UPDATE EventLog e
  SET e.EventStatusID = EventStatusID, e.JobErrorMessage = NULLIF(JobErrorMessage, ''), e.EndDateTime = NOW()
  WHERE e.EventLogID = EventLogID;
END$$

CREATE PROCEDURE usp_System_SaveEventLog_Notes(IN EventLogID INT, IN Notes TEXT)
BEGIN
  UPDATE EventLog e SET e.Notes = NULLIF(Notes, '') WHERE e.EventLogID = EventLogID;
END$$

-- The event log, newest first: runs of a status (Enums.EventStatus: -1 all not completed, -2 all
-- pending) started between two dates, with their job and its blocked-until time.
CREATE PROCEDURE usp_System_GetEventLog_List(IN EventStatusID INT, IN FromDate DATE, IN ToDate DATE)
BEGIN
  SELECT e.EventLogID AS EVENTLOGID, e.StartDateTime AS STARTDATETIME, e.EndDateTime AS ENDDATETIME,
         e.EventStatusID AS EVENTSTATUSID, s.EventStatusName AS EVENTSTATUSNAME, t.EventTypeName AS EVENTTYPENAME,
         e.JobID AS JOBID, j.JobName AS JOBNAME, e.ScheduleName AS SCHEDULENAME, e.SchedulerName AS SCHEDULERNAME,
         j.BlockedUntilDateTime AS BLOCKEDUNTILDATETIME, LEFT(e.JobErrorMessage, 200) AS SHORTJOBERRORMESSAGE,
         LEFT(e.Notes, 200) AS SHORTNOTES
  FROM EventLog e
  JOIN EventStatus s ON s.EventStatusID = e.EventStatusID
  LEFT JOIN EventType t ON t.EventTypeID = e.EventTypeID
  LEFT JOIN DBScheduleJob j ON j.JobID = e.JobID
  WHERE (EventStatusID IS NULL OR e.EventStatusID = EventStatusID
         OR (EventStatusID = -1 AND e.EventStatusID NOT IN (2, 7))
         OR (EventStatusID = -2 AND e.EventStatusID IN (1, 6, 9, 10)))
    AND (FromDate IS NULL OR e.StartDateTime >= FromDate)
    AND (ToDate IS NULL OR e.StartDateTime < DATE_ADD(ToDate, INTERVAL 1 DAY))
  ORDER BY e.EventLogID DESC;
END$$

CREATE PROCEDURE usp_System_GetEventLog(IN EventLogID INT)
BEGIN
  SELECT e.EventLogID AS EVENTLOGID, e.StartDateTime AS STARTDATETIME, e.EndDateTime AS ENDDATETIME,
         e.EventStatusID AS EVENTSTATUSID, s.EventStatusName AS EVENTSTATUSNAME, e.EventTypeID AS EVENTTYPEID,
         t.EventTypeName AS EVENTTYPENAME, e.JobID AS JOBID, j.JobName AS JOBNAME, e.ParameterText AS PARAMETERTEXT,
         e.RequestedByUID AS REQUESTEDBYUID, u.DisplayName AS REQUESTEDBYNAME, e.ScheduleDateTime AS SCHEDULEDATETIME,
         e.ScheduleID AS SCHEDULEID, e.ScheduleName AS SCHEDULENAME, e.SchedulerID AS SCHEDULERID,
         e.SchedulerName AS SCHEDULERNAME, e.JobErrorMessage AS JOBERRORMESSAGE, e.Notes AS NOTES
  FROM EventLog e
  JOIN EventStatus s ON s.EventStatusID = e.EventStatusID
  LEFT JOIN EventType t ON t.EventTypeID = e.EventTypeID
  LEFT JOIN DBScheduleJob j ON j.JobID = e.JobID
  LEFT JOIN DBUser u ON u.DBUserID = e.RequestedByUID
  WHERE e.EventLogID = EventLogID;
END$$

CREATE PROCEDURE usp_System_GetCurrentVersion()
BEGIN
  SELECT v.CurrentVersionID AS CURRENTVERSIONID, v.VersionNumber AS VERSIONNUMBER, v.VersionDateTime AS VERSIONDATETIME
  FROM CurrentVersion v
  ORDER BY v.CurrentVersionID DESC
  LIMIT 1;
END$$

DELIMITER ;

-- =============================================================================================
-- Background jobs (JobManager): the scheduler's task list, the procedures the jobs run, and the
-- seeded scheduler, jobs and schedules that make each job due. A schedule is due at its latest
-- slot (StartDateTime plus whole IntervalMinutes up to now) until a run of that slot is logged.
-- =============================================================================================

-- The backup blob storage (Enums.RemoteServer.BackupBlobStorage): Azurite's blob service on this
-- machine with its development account and key.
INSERT INTO RemoteServer (RemoteServerID, RemoteServerTypeID, AdminName, ServerName, Port, UserName, LoginPassword, DisplayName, IsSecure)
VALUES (2, 2, 'Backup Blob Storage', '127.0.0.1', 10000, 'devstoreaccount1',
        'Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==', 'Backup Blob Storage', FALSE);

-- The e-mail helper sends only while a test address is set on a database that is not live; the
-- SQL timeout alert goes to the administrators.
UPDATE Config SET TestEmailAddress = 'test@mirelia.test' WHERE TestEmailAddress IS NULL;
UPDATE DBUser SET EmailAddress = 'admin@mirelia.test' WHERE DBUserID = 1 AND EmailAddress IS NULL;

INSERT INTO DBScheduler (SchedulerID, SchedulerName) VALUES (1, 'MIRELIA Scheduler');

-- Enums.DBScheduleJobDef; operation subtypes as JobManager reads them (Enums.OperationSubType).
INSERT INTO DBScheduleJobDef (JobDefID, JobDefName, OperationTypeID, OperationSubTypeID) VALUES
(596, 'Security Refresh', 2, 45), (279, 'ExecProc ErrorLog Retry', 1, 54), (281, 'ExecProc ErrorLog Overnight', 1, 54),
(280, 'ExecProc EventLog Overnight', 1, 54), (278, 'ExecProc LoginSession Overnight', 1, 54),
(286, 'ExecProc Address DeleteOrphans', 1, 54), (688, 'ExecProc DBUser DeleteIsNotVerified', 1, 54),
(614, 'ExecProc Overnight', 1, 54), (282, 'ExecProc RefreshIndexes', 1, 54), (703, 'SQL Timeout Alert', 2, 57),
(491, 'Backup Database', 2, 30), (510, 'Manage Backups', 2, 33), (2, 'Backup To Blob', 2, 46),
(515, 'Manage Blob Backups', 2, 49);

-- Enums.DBScheduleJob (this server's jobs); JobManager picks an ExecProc job's class by JobID.
INSERT INTO DBScheduleJob (JobID, JobDefID, JobName, OperationTypeID, OperationSubTypeID, BackupRetentionDays) VALUES
(750, 596, 'Security Refresh', 2, 45, NULL), (851, 279, 'ExecProc ErrorLog Retry', 1, 54, NULL),
(1665, 281, 'ExecProc ErrorLog Overnight', 1, 54, NULL), (1666, 280, 'ExecProc EventLog Overnight', 1, 54, NULL),
(1667, 278, 'ExecProc LoginSession Overnight', 1, 54, NULL), (1905, 286, 'ExecProc Address DeleteOrphans', 1, 54, NULL),
(2245, 688, 'ExecProc DBUser DeleteIsNotVerified', 1, 54, NULL), (1944, 614, 'ExecProc Overnight', 1, 54, NULL),
(441, 282, 'ExecProc RefreshIndexes', 1, 54, NULL), (2309, 703, 'SQL Timeout Alert', 2, 57, NULL),
(442, 491, 'Backup Database', 2, 30, NULL), (473, 510, 'Manage Backups', 2, 33, 7),
(753, 2, 'Backup To Blob', 2, 46, NULL), (754, 515, 'Manage Blob Backups', 2, 49, 7);

-- The jobs work on the database they are deployed into; its backups go to a folder and a blob
-- container of its own.
UPDATE DBScheduleJob
SET FromServerShortName = 'LOCALHOST', FromDatabaseName = DATABASE(), ToDatabaseName = DATABASE(),
    BackupFileFolder = IF(OperationSubTypeID IN (30, 33, 46), CONCAT('/tmp/mirelia-backups/', DATABASE()), NULL),
    BackupContainerName = IF(OperationSubTypeID IN (46, 49), CONCAT(LOWER(REPLACE(DATABASE(), '_', '-')), '-backups'), NULL);

-- Daily from 01:00 in this order; the error log retry hourly and the SQL timeout alert every 15 minutes.
INSERT INTO DBSchedule (ScheduleID, ScheduleName, JobID, SchedulerID, StartDateTime, IntervalMinutes) VALUES
(1, 'Daily 01:00', 750, 1, '2024-01-01 01:00:00', 1440), (2, 'Hourly', 851, 1, '2024-01-01 00:05:00', 60),
(3, 'Daily 01:10', 1665, 1, '2024-01-01 01:10:00', 1440), (4, 'Daily 01:15', 1666, 1, '2024-01-01 01:15:00', 1440),
(5, 'Daily 01:20', 1667, 1, '2024-01-01 01:20:00', 1440), (6, 'Daily 01:25', 1905, 1, '2024-01-01 01:25:00', 1440),
(7, 'Daily 01:30', 2245, 1, '2024-01-01 01:30:00', 1440), (8, 'Daily 01:35', 1944, 1, '2024-01-01 01:35:00', 1440),
(9, 'Daily 01:40', 441, 1, '2024-01-01 01:40:00', 1440), (10, 'Every 15 minutes', 2309, 1, '2024-01-01 00:00:00', 15),
(11, 'Daily 02:00', 442, 1, '2024-01-01 02:00:00', 1440), (12, 'Daily 02:30', 473, 1, '2024-01-01 02:30:00', 1440),
(13, 'Daily 03:00', 753, 1, '2024-01-01 03:00:00', 1440), (14, 'Daily 03:30', 754, 1, '2024-01-01 03:30:00', 1440);

DELIMITER $$

-- The jobs due now for the scheduler (all schedulers when NULL), one row per due schedule with
-- the slot it is due for, in schedule order. A job blocked until later is left out.
CREATE PROCEDURE usp_System_GetDBScheduleJob_TaskList(IN SchedulerID INT)
BEGIN
  SELECT t.JobID AS JOBID, t.JobName AS JOBNAME, t.ScheduleID AS SCHEDULEID, t.ScheduleName AS SCHEDULENAME,
         t.SlotDateTime AS SCHEDULEDATETIME, t.SchedulerID AS SCHEDULERID, t.SchedulerName AS SCHEDULERNAME
  FROM (SELECT s.ScheduleID, s.ScheduleName, s.DayOfWeek, s.HourOfDay, j.JobID, j.JobName, j.BlockedUntilDateTime,
               r.SchedulerID, r.SchedulerName,
               IF(s.IntervalMinutes IS NULL, s.StartDateTime,
                  s.StartDateTime + INTERVAL (FLOOR(TIMESTAMPDIFF(MINUTE, s.StartDateTime, NOW()) / s.IntervalMinutes) * s.IntervalMinutes) MINUTE) AS SlotDateTime
        FROM DBSchedule s
        JOIN DBScheduleJob j ON j.JobID = s.JobID
        LEFT JOIN DBScheduler r ON r.SchedulerID = s.SchedulerID
        WHERE s.IsActive AND j.IsActive AND IFNULL(r.IsActive, TRUE) AND s.StartDateTime <= NOW()
          AND (SchedulerID IS NULL OR s.SchedulerID = SchedulerID)) t
  WHERE (t.BlockedUntilDateTime IS NULL OR t.BlockedUntilDateTime <= NOW())
    AND (t.DayOfWeek IS NULL OR DAYOFWEEK(t.SlotDateTime) = t.DayOfWeek)
    AND (t.HourOfDay IS NULL OR HOUR(t.SlotDateTime) = t.HourOfDay)
    AND NOT EXISTS (SELECT 1 FROM EventLog e WHERE e.ScheduleID = t.ScheduleID AND e.ScheduleDateTime >= t.SlotDateTime)
  ORDER BY t.ScheduleID;
END$$

-- Checks the backup file name; the SQL Server stand-in then writes the backup into that file
-- (BACKUP DATABASE on SQL Server, mariadb-dump here).
CREATE PROCEDURE usp_Admin_ProcessDatabaseBackup(IN DatabaseBackupFileName VARCHAR(500))
BEGIN
  IF NULLIF(TRIM(DatabaseBackupFileName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'The backup file name has not been given.';
  END IF;
END$$

-- Errors older than 90 days, and performance rows (ErrorTypeID 2) older than 7 days, are deleted.
CREATE PROCEDURE usp_System_ProcessErrorLog_Overnight()
BEGIN
  DELETE FROM ErrorLog
  WHERE ErrorDateTime < NOW() - INTERVAL 90 DAY OR (ErrorTypeID = 2 AND ErrorDateTime < NOW() - INTERVAL 7 DAY);
END$$

-- A call that succeeded when retried (ErrorTypeID 12, SQL Retry Success) is no error once a day has passed.
CREATE PROCEDURE usp_System_ProcessErrorLog_Retry()
BEGIN
  DELETE FROM ErrorLog WHERE ErrorTypeID = 12 AND ErrorDateTime < NOW() - INTERVAL 1 DAY;
END$$

-- Finished runs older than 90 days are deleted.
CREATE PROCEDURE usp_System_ProcessEventLog_Overnight()
BEGIN
  DELETE FROM EventLog WHERE StartDateTime < NOW() - INTERVAL 90 DAY AND EventStatusID NOT IN (1, 6);
END$$

-- Login sessions older than 30 days are deleted.
CREATE PROCEDURE usp_System_ProcessLoginSession_Overnight()
BEGIN
  DELETE FROM LoginSession WHERE AddedDateTime < NOW() - INTERVAL 30 DAY;
END$$

-- Runs left in progress since before yesterday are closed as Missing, and forced log-outs of the
-- days before are ended.
CREATE PROCEDURE usp_System_ProcessOvernight()
BEGIN
  UPDATE EventLog SET EventStatusID = 5, EndDateTime = NOW()
  WHERE EventStatusID = 1 AND StartDateTime < NOW() - INTERVAL 1 DAY;
  UPDATE DBUser SET ForcedLogOutDateTime = NULL, LogOutNotes = NULL
  WHERE ForcedLogOutDateTime < NOW() - INTERVAL 1 DAY;
END$$

-- Addresses that no ...AddressID column of another table refers to are deleted.
CREATE PROCEDURE usp_ProcessAddress_DeleteOrphans()
BEGIN
  DECLARE refs TEXT;
  SELECT GROUP_CONCAT(CONCAT('SELECT `', c.COLUMN_NAME, '` FROM `', c.TABLE_NAME, '` WHERE `', c.COLUMN_NAME, '` IS NOT NULL')
                      SEPARATOR ' UNION ') INTO refs
  FROM information_schema.COLUMNS c
  JOIN information_schema.TABLES t ON t.TABLE_SCHEMA = c.TABLE_SCHEMA AND t.TABLE_NAME = c.TABLE_NAME AND t.TABLE_TYPE = 'BASE TABLE'
  WHERE c.TABLE_SCHEMA = DATABASE() AND c.COLUMN_NAME LIKE '%AddressID' AND c.TABLE_NAME <> 'Address';
  SET @deleteOrphans = CONCAT('DELETE FROM Address WHERE AddressID NOT IN (', IFNULL(refs, 'SELECT NULL FROM DUAL WHERE FALSE'), ')');
  PREPARE stmt FROM @deleteOrphans;
  EXECUTE stmt;
  DEALLOCATE PREPARE stmt;
END$$

-- Users whose e-mail was never verified (Verify Email Pending, Not Verified) and who never logged
-- in are deleted.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_DeleteIsNotVerified()
BEGIN
  DELETE FROM DBUser WHERE UserStatusID IN (1, 2) AND LastLoginDateTime IS NULL;
END$$

-- Rebuilds the indexes of every table of the database.
CREATE PROCEDURE usp_Admin_ProcessRefreshIndexes()
BEGIN
  DECLARE done BOOLEAN DEFAULT FALSE;
  DECLARE tableName VARCHAR(64);
  DECLARE tables CURSOR FOR
    SELECT t.TABLE_NAME FROM information_schema.TABLES t WHERE t.TABLE_SCHEMA = DATABASE() AND t.TABLE_TYPE = 'BASE TABLE';
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = TRUE;
  OPEN tables;
  refresh: LOOP
    FETCH tables INTO tableName;
    IF done THEN LEAVE refresh; END IF;
    SET @refreshIndexes = CONCAT('ALTER TABLE `', REPLACE(tableName, '`', '``'), '` FORCE');
    PREPARE stmt FROM @refreshIndexes;
    EXECUTE stmt;
    DEALLOCATE PREPARE stmt;
  END LOOP;
  CLOSE tables;
END$$

-- The SQL timeouts (ErrorTypeID 15) logged since the alert's last finished run (or the last hour):
-- one row with the alert text when there were any, none otherwise.
CREATE PROCEDURE usp_System_GetErrorLog_SQLTimeoutAlertText()
BEGIN
  DECLARE fromDateTime DATETIME;
  DECLARE toDateTime DATETIME DEFAULT NOW();
  DECLARE timeouts INT;
  SELECT IFNULL(MAX(e.StartDateTime), toDateTime - INTERVAL 1 HOUR) INTO fromDateTime
  FROM EventLog e JOIN DBScheduleJob j ON j.JobID = e.JobID
  WHERE j.OperationSubTypeID = 57 AND e.EventStatusID IN (2, 7, 8);
  SELECT COUNT(*) INTO timeouts FROM ErrorLog l
  WHERE l.ErrorTypeID = 15 AND l.ErrorDateTime >= fromDateTime AND l.ErrorDateTime <= toDateTime;
  SELECT CONCAT(timeouts, ' SQL timeout', IF(timeouts = 1, ' was', 's were'), ' logged on ', DATABASE(), ' between ',
                DATE_FORMAT(fromDateTime, '%d/%m/%Y %H:%i'), ' and ', DATE_FORMAT(toDateTime, '%d/%m/%Y %H:%i'), '.') AS TIMEOUTALERTTEXT,
         fromDateTime AS FROMDATETIME, toDateTime AS TODATETIME, fn_Bit(TRUE) AS ISALERT, fn_Bit(FALSE) AS ISAUTOSQLTIMEOUTAZURELEVEL
  FROM DUAL WHERE timeouts > 0;
END$$

-- The SQL timeouts between two times, one line per event with its count.
CREATE PROCEDURE usp_System_GetErrorLog_SQLTimeoutList(IN FromDateTime DATETIME, IN ToDateTime DATETIME)
BEGIN
  SELECT CONCAT(IFNULL(l.EventName, '(no event)'), ': ', COUNT(*)) AS EVENTNAMECOUNT
  FROM ErrorLog l
  WHERE l.ErrorTypeID = 15 AND (FromDateTime IS NULL OR l.ErrorDateTime >= FromDateTime)
    AND (ToDateTime IS NULL OR l.ErrorDateTime <= ToDateTime)
  GROUP BY l.EventName
  ORDER BY COUNT(*) DESC, l.EventName;
END$$

-- Who gets the alerts: the active administrators with an e-mail address.
CREATE PROCEDURE usp_System_GetConfig_SMSAlertRecipientList()
BEGIN
  SELECT u.DisplayName AS DISPLAYNAME, u.EmailAddress AS EMAILADDRESS
  FROM DBUser u
  WHERE u.IsActive AND u.UserRoleID = 1 AND NULLIF(u.EmailAddress, '') IS NOT NULL
  ORDER BY u.DisplayName;
END$$

DELIMITER ;
