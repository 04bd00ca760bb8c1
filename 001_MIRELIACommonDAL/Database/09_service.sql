-- MIRELIA database, service area: service calls (jobs) on a client's machine, their engineers and
-- the engineers' sign-off, the installation and demonstration check lists, the operators trained
-- and extra items demonstrated, the PM service actions, the machine's installation levels and the
-- engineers' timesheets, with the procedures of the service call and timesheet screens and the
-- Excel service reports.
-- A service call's number is given on its first save. Its status (Enums.JobStatus) follows from
-- what is recorded: Closed, else Complete, else In Progress once a timesheet is entered, else
-- Assigned once an engineer is added, else Unassigned. Only a complete call can be closed;
-- re-opening makes it complete again.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Job (
  JobID             INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobNumber         INT          NOT NULL UNIQUE,
  ClientID          INT          NOT NULL REFERENCES Client (ClientID),
  MachineID         INT          NOT NULL REFERENCES Machine (MachineID),
  JobTypeID         INT          NOT NULL,
  JobDate           DATE         NOT NULL,
  ClientOrderNumber VARCHAR(50)  NULL,
  GeneralComments   TEXT         NULL,
  Notes             TEXT         NULL,
  IsRepair          BOOLEAN      NOT NULL DEFAULT FALSE,
  IsSoftwareUpgrade BOOLEAN      NOT NULL DEFAULT FALSE,
  IsWarranty        BOOLEAN      NOT NULL DEFAULT FALSE,
  -- The machine's control as found on this call (the Machine tab).
  NCModel           VARCHAR(100) NULL,
  NCSerialNo        VARCHAR(100) NULL,
  NCControlUnit     VARCHAR(100) NULL,
  OEMNo             VARCHAR(100) NULL,
  COANo             VARCHAR(100) NULL,
  MainASoftware     VARCHAR(100) NULL,
  MainBSoftware     VARCHAR(100) NULL,
  Ladder            VARCHAR(100) NULL,
  -- PM service calls record ticks per PM line; older ones recorded action values.
  IsNewPMService    BOOLEAN      NOT NULL DEFAULT TRUE,
  IsComplete        BOOLEAN      NOT NULL DEFAULT FALSE,
  CompletedDateTime DATETIME     NULL,
  IsJobClosed       BOOLEAN      NOT NULL DEFAULT FALSE,
  JobClosedByUID    INT          NULL REFERENCES DBUser (DBUserID),
  JobClosedDate     DATE         NULL,
  CreatedDateTime   DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP,
  CreatedByUID      INT          NULL REFERENCES DBUser (DBUserID)
);

-- An engineer on a service call, with the engineer's sign-off of it.
CREATE TABLE JobEngineer (
  JobEngineerID                INT     NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID                        INT     NOT NULL REFERENCES Job (JobID),
  EngineerUID                  INT     NOT NULL REFERENCES DBUser (DBUserID),
  AcceptanceCustomerContactID  INT     NULL,
  EngineerRemarks              TEXT    NULL,
  CustomerRemarks              TEXT    NULL,
  IsMachineFullyOperational    BOOLEAN NOT NULL DEFAULT FALSE,
  IsSafetyFunctionsOperational BOOLEAN NOT NULL DEFAULT FALSE,
  ReportIssueDate              DATE    NULL,
  IsReportIssued               BOOLEAN NOT NULL DEFAULT FALSE,
  UNIQUE (JobID, EngineerUID)
);

-- The check list items of installation (1) and demonstration (2) calls; JobChecklist_Update
-- copies the active items of a call's type onto the call.
CREATE TABLE CheckListItem (
  CheckListItemID   INT          NOT NULL PRIMARY KEY,
  CheckListItemName VARCHAR(100) NOT NULL,
  JobTypeID         INT          NOT NULL,
  IsActive          BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE JobCheckList (
  JobChecklistID  INT     NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID           INT     NOT NULL REFERENCES Job (JobID),
  CheckListItemID INT     NOT NULL REFERENCES CheckListItem (CheckListItemID),
  IsChecked       BOOLEAN NOT NULL DEFAULT FALSE,
  UNIQUE (JobID, CheckListItemID)
);

CREATE TABLE JobOperator (
  OperatorID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID        INT          NOT NULL REFERENCES Job (JobID),
  OperatorName VARCHAR(100) NOT NULL
);

CREATE TABLE AdditionalDemoItem (
  AdditionalDemoItemID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID                  INT          NOT NULL REFERENCES Job (JobID),
  AdditionalDemoItemName VARCHAR(100) NOT NULL
);

-- The lines of the PM service check sheet, by PM section (Enums.PMSection); PMAction_Update
-- copies the active lines onto a PM service call.
CREATE TABLE PMLine (
  PMLineID    INT          NOT NULL PRIMARY KEY,
  PMLineName  VARCHAR(150) NOT NULL,
  PMSectionID INT          NOT NULL,
  IsActive    BOOLEAN      NOT NULL DEFAULT TRUE
);

-- A PM line on a call: what was done (ticks) and the action each part needs (Enums.PMActionType).
CREATE TABLE PMAction (
  PMActionID              INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID                   INT          NOT NULL REFERENCES Job (JobID),
  PMLineID                INT          NOT NULL REFERENCES PMLine (PMLineID),
  IsCheckAdjust           BOOLEAN      NOT NULL DEFAULT FALSE,
  IsClean                 BOOLEAN      NOT NULL DEFAULT FALSE,
  IsReplace               BOOLEAN      NOT NULL DEFAULT FALSE,
  CheckAdjustActionTypeID INT          NOT NULL DEFAULT 1,
  CleanActionTypeID       INT          NOT NULL DEFAULT 1,
  ReplaceActionTypeID     INT          NOT NULL DEFAULT 1,
  FurtherActionTypeID     INT          NOT NULL DEFAULT 1,
  Notes                   VARCHAR(500) NULL,
  UNIQUE (JobID, PMLineID)
);

-- The levels measured when a machine is installed (Enums.MachineInstallationKey), by machine kind
-- (Enums.MachineInstallationType), and the values measured on a machine.
CREATE TABLE MachineInstallationKey (
  MachineInstallationKeyID   INT         NOT NULL PRIMARY KEY,
  MachineInstallationKeyName VARCHAR(50) NOT NULL,
  MachineInstallationTypeID  INT         NOT NULL
);

CREATE TABLE MachineInstallation (
  MachineInstallationID    INT         NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MachineID                INT         NOT NULL REFERENCES Machine (MachineID),
  MachineInstallationKeyID INT         NOT NULL REFERENCES MachineInstallationKey (MachineInstallationKeyID),
  MachineInstallationValue VARCHAR(50) NULL,
  UNIQUE (MachineID, MachineInstallationKeyID)
);

CREATE TABLE Timesheet (
  TimesheetID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  JobID         INT          NOT NULL REFERENCES Job (JobID),
  EngineerUID   INT          NOT NULL REFERENCES DBUser (DBUserID),
  TimesheetDate DATE         NOT NULL,
  TimeIn        DATETIME     NOT NULL,
  TimeOut       DATETIME     NOT NULL,
  WorkHours     DECIMAL(6,2) NOT NULL,
  TravelHours   DECIMAL(6,2) NOT NULL
);

-- Seed rows -----------------------------------------------------------------------------------

-- The installation check list (job type 1) and the demonstration check list (job type 2). The
-- Excel reports read each item's tick by its ID (Job_FullDetails).
INSERT INTO CheckListItem (CheckListItemID, CheckListItemName, JobTypeID) VALUES
(1, 'Manuals', 1), (2, 'Acceptance Test Chart', 1), (3, 'Parameter List', 1), (4, 'Name Plates', 1),
(5, 'Tool Kit', 1), (6, 'Tooling', 1), (7, 'Options', 1), (8, 'Data / Parameters Backed Up', 1),
(9, 'M/C Bolted Down', 1), (10, 'Machine Fully Cleaned', 1), (11, 'Machine Fully Operational', 1),
(12, 'Safety Functions Operational', 1),
(13, 'Operation Panel', 2), (14, 'Display Screens', 2), (15, 'Safety Operations', 2),
(16, 'Tool Eye / Tool Length Calibration', 2), (17, 'Tool Setting', 2), (18, 'Programming Assistance', 2),
(19, 'Machine / Component Set-up', 2), (20, 'Machining of Component', 2), (21, 'Coolant and Oil Refill Points', 2),
(22, 'Coolant System', 2), (23, 'Alarm Procedure', 2), (24, 'Diagnostic Procedure', 2),
(25, 'Relative Parameters', 2), (26, 'Probing System', 2);

-- The PM service check sheet, as Enums.PMLine names it (no lines 2, 34 and 35); the PM service
-- report places each line by its ID and section.
INSERT INTO PMLine (PMLineID, PMLineName, PMSectionID) VALUES
(1, 'Hydraulic / slideway oil', 1), (3, 'Spindle lube / chiller fluid', 1), (4, 'Spindle lube / chiller filters', 1),
(5, 'Hyd / slide / spindle lube test: leaks, pumps, flow units, gauges, hoses, c/balance', 1),
(6, 'Coolant filters', 1), (7, 'Coolant operation: leaks, pumps, hoses', 1),
(8, 'Operation / leaks', 2), (9, 'Air pressure: gauges, pipes, hoses', 2), (10, 'Air filters', 2),
(11, 'Cabinet: control, motor, M/C fans, heat exchangers', 3), (12, 'Work / operation condition lights', 3),
(13, 'External guards, covers, windows', 4), (14, 'Safety interlock operations', 4), (15, 'Tool measure operation', 4),
(16, 'Tool measure calibration', 4), (17, 'Maintenance check reset', 4),
(18, 'Operation / noise / vibration', 5), (19, 'Alignment / C axis repeat / spindle orient', 5),
(20, 'Belts, motors, encoders, switches, sensors, cables, connectors', 5), (21, 'Chuck operation / tool clamping', 5),
(36, 'Grease chuck', 5),
(22, 'Operation / noise / vibration', 6), (23, 'Alignment / turret centreline', 6),
(24, 'Assembly, motor, encoder, switches, sensors, cables, connectors', 6),
(25, 'Operation / noise / vibration', 7), (26, 'Positioning / repeatability / backlash', 7),
(27, 'Belts, motors, encoders, switches, sensors, cables, connectors', 7), (28, 'Covers / wipers', 7),
(29, 'Operation / noise / vibration', 8), (30, 'Alignment', 8),
(31, 'Assembly, drive, switches, sensors, cables, connectors', 8),
(32, 'Operation / noise / vibration', 9), (33, 'Assembly, motor, encoder, switches, sensors, cables, connectors', 9);

-- The service reports are written into Config's Report File Folder: one every machine has.
UPDATE Config SET ReportFileFolder = '/tmp' WHERE ReportFileFolder IS NULL;

INSERT INTO MachineInstallationKey (MachineInstallationKeyID, MachineInstallationKeyName, MachineInstallationTypeID) VALUES
(1, 'XZ Value', 1), (2, 'XY Value', 1), (3, 'YZ Value', 1),
(4, 'YZ Value', 2), (5, 'XZ Value', 2), (6, 'XY Value', 2), (7, 'Y Value', 2), (8, 'X Value', 2);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- "SC000012": how a service call number is shown.
CREATE FUNCTION fn_FullJobNumber(JobNumber INT) RETURNS VARCHAR(20) DETERMINISTIC
RETURN CONCAT('SC', LPAD(JobNumber, 6, '0'))$$

-- Hours as hours and minutes: 7.75 gives "7:45".
CREATE FUNCTION fn_HoursText(Hours DECIMAL(9,2)) RETURNS VARCHAR(20) DETERMINISTIC
RETURN CONCAT(FLOOR(IFNULL(Hours, 0)), ':', LPAD(ROUND((IFNULL(Hours, 0) - FLOOR(IFNULL(Hours, 0))) * 60), 2, '0'))$$

-- Enums.JobStatus of a call, from what is recorded on it.
CREATE FUNCTION fn_JobStatusID(JobID INT) RETURNS INT READS SQL DATA
BEGIN
  RETURN (SELECT CASE WHEN j.IsJobClosed THEN 5
                      WHEN j.IsComplete THEN 4
                      WHEN EXISTS (SELECT 1 FROM Timesheet t WHERE t.JobID = j.JobID) THEN 3
                      WHEN EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = j.JobID) THEN 2
                      ELSE 1 END
          FROM Job j WHERE j.JobID = JobID);
END$$

-- Enums.TrafficLight of a status: Unassigned Red, Assigned Yellow, In Progress Amber, Complete
-- Green, Closed Grey.
CREATE FUNCTION fn_JobTrafficLightID(JobStatusID INT) RETURNS INT DETERMINISTIC
RETURN CASE JobStatusID WHEN 1 THEN 3 WHEN 2 THEN 5 WHEN 3 THEN 2 WHEN 4 THEN 1 ELSE 7 END$$

CREATE FUNCTION fn_JobCheckListChecked(JobID INT, CheckListItemID INT) RETURNS BOOLEAN READS SQL DATA
RETURN EXISTS (SELECT 1 FROM JobCheckList c WHERE c.JobID = JobID AND c.CheckListItemID = CheckListItemID AND c.IsChecked)$$

CREATE FUNCTION fn_MachineInstallationValue(MachineID INT, MachineInstallationKeyID INT) RETURNS VARCHAR(50) READS SQL DATA
RETURN (SELECT i.MachineInstallationValue FROM MachineInstallation i
        WHERE i.MachineID = MachineID AND i.MachineInstallationKeyID = MachineInstallationKeyID)$$

-- The PM lines of a call with something done or an action recorded, and the issues with an action
-- on the call (counts come back as INT through a function, not as BIGINT).
CREATE FUNCTION fn_JobPMServiceCount(JobID INT) RETURNS INT READS SQL DATA
RETURN (SELECT COUNT(*) FROM PMAction a WHERE a.JobID = JobID
        AND (a.IsCheckAdjust OR a.IsClean OR a.IsReplace OR a.FurtherActionTypeID <> 1))$$

CREATE FUNCTION fn_JobIssueCount(JobID INT) RETURNS INT READS SQL DATA
RETURN (SELECT COUNT(DISTINCT a.IssueID) FROM IssueAction a WHERE a.JobID = JobID AND a.IssueID IS NOT NULL)$$

-- Nothing on a closed call may change: raises the message when the call is closed.
CREATE PROCEDURE usp_Job_CheckNotClosed(IN JobID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.IsJobClosed) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This service call is closed and cannot be changed.';
  END IF;
END$$

CREATE PROCEDURE usp_GetJob(IN JobID INT)
BEGIN
  SELECT j.JobID AS JOBID, j.JobNumber AS JOBNUMBER, fn_FullJobNumber(j.JobNumber) AS FULLJOBNUMBER,
         j.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, j.MachineID AS MACHINEID,
         fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME,
         cs.MachineControlSystemName AS MACHINECONTROLSYSTEMNAME, m.DefaultEngineerUID AS DEFAULTENGINEERUID,
         m.WarrantyStartDate AS WARRANTYSTARTDATE, m.WarrantyEndDate AS WARRANTYENDDATE,
         m.NCModel AS MACHINENCMODEL, m.NCSerialNo AS MACHINENCSERIALNO, m.NCControlUnit AS MACHINENCCONTROLUNIT,
         m.OEMNo AS MACHINEOEMNO, m.COANo AS MACHINECOANO, m.MainASoftware AS MACHINEMAINASOFTWARE,
         m.MainBSoftware AS MACHINEMAINBSOFTWARE, m.Ladder AS MACHINELADDER,
         j.JobTypeID AS JOBTYPEID, t.JobTypeName AS JOBTYPENAME, x.JOBSTATUSID, s.JobStatusName AS JOBSTATUSNAME,
         fn_JobTrafficLightID(x.JOBSTATUSID) AS TRAFFICLIGHTID, j.JobDate AS JOBDATE,
         j.ClientOrderNumber AS CLIENTORDERNUMBER, j.GeneralComments AS GENERALCOMMENTS, j.Notes AS NOTES,
         j.IsRepair AS ISREPAIR, j.IsSoftwareUpgrade AS ISSOFTWAREUPGRADE, j.IsWarranty AS ISWARRANTY,
         j.NCModel AS NCMODEL, j.NCSerialNo AS NCSERIALNO, j.NCControlUnit AS NCCONTROLUNIT, j.OEMNo AS OEMNO,
         j.COANo AS COANO, j.MainASoftware AS MAINASOFTWARE, j.MainBSoftware AS MAINBSOFTWARE, j.Ladder AS LADDER,
         j.IsNewPMService AS ISNEWPMSERVICE, j.IsComplete AS ISCOMPLETE, fn_Bit(NOT j.IsComplete) AS ISNOTCOMPLETE,
         j.IsJobClosed AS ISJOBCLOSED, fn_Bit(NOT j.IsJobClosed) AS ISNOTCLOSED,
         fn_Bit(NOT j.IsComplete AND j.JobTypeID IN (3, 4)) AS ISNOTCOMPLETEANDPMSERVICE,
         fn_Bit(NOT j.IsComplete AND j.JobTypeID = 5) AS ISNOTCOMPLETEANDSERVICE,
         j.JobClosedByUID AS JOBCLOSEDBYUID, j.JobClosedDate AS JOBCLOSEDDATE,
         j.CreatedDateTime AS CREATEDDATETIME, cu.DisplayName AS JOBCREATEDBYUSERDISPLAYNAME,
         fn_JobPMServiceCount(j.JobID) AS JOBPMSERVICECOUNT, fn_JobIssueCount(j.JobID) AS COUNTISSUES,
         CONCAT(fn_FullJobNumber(j.JobNumber), ' - ', t.JobTypeName, ' - ', c.ClientName, ' - ',
                fn_MachineFullName(mm.MachineModelNumber, m.SerialNo)) AS SUBTITLETEXT
  FROM Job j
  JOIN (SELECT j2.JobID, fn_JobStatusID(j2.JobID) AS JOBSTATUSID FROM Job j2 WHERE j2.JobID = JobID) x ON x.JobID = j.JobID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  LEFT JOIN Machine m ON m.MachineID = j.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN MachineControlSystem cs ON cs.MachineControlSystemID = m.MachineControlSystemID
  LEFT JOIN JobType t ON t.JobTypeID = j.JobTypeID
  LEFT JOIN JobStatus s ON s.JobStatusID = x.JOBSTATUSID
  LEFT JOIN DBUser cu ON cu.DBUserID = j.CreatedByUID;
END$$

-- Adds a service call (JobID Null) or updates one. A new call takes the next number and is
-- recorded as created by the signed-in user.
CREATE PROCEDURE usp_SaveJob(IN ClientOrderNumber VARCHAR(50), IN COANo VARCHAR(100), IN GeneralComments TEXT, IN IsRepair BOOLEAN,
  IN IsSoftwareUpgrade BOOLEAN, IN IsWarranty BOOLEAN, IN JobDate DATE, INOUT JobID INT, IN Ladder VARCHAR(100), IN MachineID INT,
  IN MainASoftware VARCHAR(100), IN MainBSoftware VARCHAR(100), IN NCControlUnit VARCHAR(100), IN NCModel VARCHAR(100),
  IN NCSerialNo VARCHAR(100), IN Notes TEXT, IN OEMNo VARCHAR(100), IN ClientID INT, IN JobTypeID INT, IN IsJobClosed BOOLEAN,
  IN JobClosedByUID INT, IN JobClosedDate DATE)
BEGIN
  IF ClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Client.';
  END IF;
  IF JobDate IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Commencement Date.';
  END IF;
  IF JobTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Call Type.';
  END IF;
  IF MachineID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Machine.';
  END IF;
  IF JobID IS NULL THEN
    INSERT INTO Job (JobNumber, ClientID, MachineID, JobTypeID, JobDate, ClientOrderNumber, GeneralComments, Notes, IsRepair,
      IsSoftwareUpgrade, IsWarranty, NCModel, NCSerialNo, NCControlUnit, OEMNo, COANo, MainASoftware, MainBSoftware, Ladder,
      CreatedByUID)
    SELECT IFNULL(MAX(j.JobNumber), 0) + 1, ClientID, MachineID, JobTypeID, JobDate, NULLIF(TRIM(ClientOrderNumber), ''),
           GeneralComments, Notes, IFNULL(IsRepair, FALSE), IFNULL(IsSoftwareUpgrade, FALSE), IFNULL(IsWarranty, FALSE), NCModel,
           NCSerialNo, NCControlUnit, OEMNo, COANo, MainASoftware, MainBSoftware, Ladder, fn_SessionDBUserID()
    FROM Job j;
    SET JobID = LAST_INSERT_ID();
  ELSE
    CALL usp_Job_CheckNotClosed(JobID);
    UPDATE Job j
    SET j.ClientID = ClientID, j.MachineID = MachineID, j.JobTypeID = JobTypeID, j.JobDate = JobDate,
        j.ClientOrderNumber = NULLIF(TRIM(ClientOrderNumber), ''), j.GeneralComments = GeneralComments, j.Notes = Notes,
        j.IsRepair = IFNULL(IsRepair, FALSE), j.IsSoftwareUpgrade = IFNULL(IsSoftwareUpgrade, FALSE),
        j.IsWarranty = IFNULL(IsWarranty, FALSE), j.NCModel = NCModel, j.NCSerialNo = NCSerialNo, j.NCControlUnit = NCControlUnit,
        j.OEMNo = OEMNo, j.COANo = COANo, j.MainASoftware = MainASoftware, j.MainBSoftware = MainBSoftware, j.Ladder = Ladder
    WHERE j.JobID = JobID;
  END IF;
END$$

-- The service call list. JobStatusID -1 = every call not complete, -2 = every call not closed.
-- The engineer filter finds calls the engineer is on; the list shows the first engineer added.
CREATE PROCEDURE usp_GetJob_List(IN FromDate DATE, IN ToDate DATE, IN ClientID INT, IN JobNumber INT, IN JobStatusID INT,
  IN JobTypeID INT, IN MachineID INT, IN MainRegionID INT, IN MinEngineerUID INT)
BEGIN
  SELECT x.*, s.JobStatusName AS JOBSTATUSNAME, fn_JobTrafficLightID(x.JOBSTATUSID) AS TRAFFICLIGHTID
  FROM (
    SELECT j.JobID AS JOBID, j.JobNumber AS JOBNUMBER, fn_FullJobNumber(j.JobNumber) AS FULLJOBNUMBER, j.JobDate AS JOBDATE,
           j.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, j.JobTypeID AS JOBTYPEID, t.JobTypeName AS JOBTYPENAME,
           j.MachineID AS MACHINEID, mm.MachineModelNumber AS MACHINEMODELNAME, m.SerialNo AS SERIALNO,
           r.RegionID AS MAINREGIONID, r.RegionName AS MAINREGIONNAME, fn_JobStatusID(j.JobID) AS JOBSTATUSID,
           e.EngineerUID AS MINENGINEERUID, u.DisplayName AS MINENGINEERUSERDISPLAYNAME
    FROM Job j
    LEFT JOIN Client c ON c.ClientID = j.ClientID
    LEFT JOIN Address a ON a.AddressID = c.MainAddressID
    LEFT JOIN Region r ON r.RegionID = fn_PostcodeRegionID(a.Postcode)
    LEFT JOIN JobType t ON t.JobTypeID = j.JobTypeID
    LEFT JOIN Machine m ON m.MachineID = j.MachineID
    LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
    LEFT JOIN JobEngineer e ON e.JobEngineerID = (SELECT MIN(e2.JobEngineerID) FROM JobEngineer e2 WHERE e2.JobID = j.JobID)
    LEFT JOIN DBUser u ON u.DBUserID = e.EngineerUID
    WHERE (FromDate IS NULL OR j.JobDate >= FromDate)
      AND (ToDate IS NULL OR j.JobDate <= ToDate)
      AND (ClientID IS NULL OR j.ClientID = ClientID)
      AND (JobNumber IS NULL OR j.JobNumber = JobNumber)
      AND (JobTypeID IS NULL OR j.JobTypeID = JobTypeID)
      AND (MachineID IS NULL OR j.MachineID = MachineID)
      AND (MinEngineerUID IS NULL OR EXISTS (SELECT 1 FROM JobEngineer e3 WHERE e3.JobID = j.JobID AND e3.EngineerUID = MinEngineerUID))
  ) x
  LEFT JOIN JobStatus s ON s.JobStatusID = x.JOBSTATUSID
  WHERE (MainRegionID IS NULL OR x.MAINREGIONID = MainRegionID)
    AND (JobStatusID IS NULL OR x.JOBSTATUSID = JobStatusID OR (JobStatusID = -1 AND x.JOBSTATUSID < 4)
         OR (JobStatusID = -2 AND x.JOBSTATUSID < 5))
  ORDER BY x.JOBNUMBER DESC;
END$$

-- The service call combo boxes: a client's or a machine's calls, IsNotClosed True = open ones only.
CREATE PROCEDURE usp_GetJob_SimpleList(IN ClientID INT, IN IsNotClosed BOOLEAN, IN MachineID INT)
BEGIN
  SELECT j.JobID AS JOBID, CONCAT(fn_FullJobNumber(j.JobNumber), ' - ', t.JobTypeName) AS FULLJOBNUMBER,
         j.ClientID AS CLIENTID, j.MachineID AS MACHINEID, fn_Bit(NOT j.IsJobClosed) AS ISNOTCLOSED
  FROM Job j
  LEFT JOIN JobType t ON t.JobTypeID = j.JobTypeID
  WHERE (ClientID IS NULL OR j.ClientID = ClientID)
    AND (MachineID IS NULL OR j.MachineID = MachineID)
    AND (NOT IFNULL(IsNotClosed, FALSE) OR NOT j.IsJobClosed)
  ORDER BY j.JobNumber DESC;
END$$

-- Closes a complete call, recording who closed it and when.
CREATE PROCEDURE usp_ProcessJob_Close(IN JobID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.IsJobClosed) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This service call is already closed.';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.IsComplete) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Only a complete service call can be closed.';
  END IF;
  UPDATE Job j SET j.IsJobClosed = TRUE, j.JobClosedByUID = fn_SessionDBUserID(), j.JobClosedDate = CURDATE()
  WHERE j.JobID = JobID;
END$$

CREATE PROCEDURE usp_ProcessJob_ReOpen(IN JobID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Job j WHERE j.JobID = JobID AND j.IsJobClosed) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This service call is not closed.';
  END IF;
  UPDATE Job j SET j.IsJobClosed = FALSE, j.JobClosedByUID = NULL, j.JobClosedDate = NULL WHERE j.JobID = JobID;
END$$

-- Marks a call complete (IsComplete True) or not complete again. A call is completed by one of
-- its engineers, so it needs one; a closed call stays as it is.
CREATE PROCEDURE usp_ProcessJob_Complete(IN IsComplete BOOLEAN, INOUT JobID INT)
BEGIN
  CALL usp_Job_CheckNotClosed(JobID);
  IF IsComplete AND NOT EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = JobID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please add an engineer before completing the service call.';
  END IF;
  UPDATE Job j SET j.IsComplete = IFNULL(IsComplete, FALSE), j.CompletedDateTime = IF(IsComplete, NOW(), NULL)
  WHERE j.JobID = JobID;
END$$

-- Records that the engineer's report of the call has been issued; it needs the engineer's report
-- issue date. EngineerUID comes back as given.
CREATE PROCEDURE usp_ProcessJob_IssueReport(INOUT EngineerUID INT, IN JobID INT)
BEGIN
  IF EngineerUID IS NULL OR NOT EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = JobID AND e.EngineerUID = EngineerUID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select an engineer of the service call.';
  END IF;
  IF EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = JobID AND e.EngineerUID = EngineerUID AND e.ReportIssueDate IS NULL) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please save a Report Issue Date for the engineer before issuing the report.';
  END IF;
  UPDATE JobEngineer e SET e.IsReportIssued = TRUE WHERE e.JobID = JobID AND e.EngineerUID = EngineerUID;
END$$

-- Everything an engineer's Excel report of a call shows: the call, the client's main address and
-- telephone, the machine, the engineer's sign-off and last timesheet date, the check list ticks
-- and the machine's installation levels.
CREATE PROCEDURE usp_GetJob_FullDetails(IN EngineerUID INT, IN JobID INT)
BEGIN
  SELECT j.JobID AS JOBID, fn_FullJobNumber(j.JobNumber) AS FULLJOBNUMBER, j.JobDate AS JOBDATE, j.JobTypeID AS JOBTYPEID,
         t.JobTypeName AS JOBTYPENAME, s.JobStatusName AS JOBSTATUSNAME, j.ClientOrderNumber AS CLIENTORDERNUMBER,
         j.IsWarranty AS ISWARRANTY, j.IsComplete AS ISCOMPLETE,
         c.ClientName AS CLIENTNAME, a.Address1 AS MAINADDRESS1, a.Address2 AS MAINADDRESS2,
         NULLIF(CONCAT_WS(', ', NULLIF(a.Town, ''), NULLIF(a.Postcode, '')), '') AS MAINADDRESS3, c.TelephoneNumber AS PHONE,
         fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME, mm.MachineModelNumber AS MACHINEMODELNAME,
         m.SerialNo AS SERIALNO, cs.MachineControlSystemName AS MACHINECONTROLSYSTEMNAME,
         j.NCModel AS NCMODEL, j.NCSerialNo AS NCSERIALNO, j.NCControlUnit AS NCCONTROLUNIT, j.OEMNo AS OEMNO, j.COANo AS COANO,
         j.MainASoftware AS MAINASOFTWARE, j.MainBSoftware AS MAINBSOFTWARE, j.Ladder AS LADDER,
         e.EngineerUID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME, e.EngineerRemarks AS ENGINEERREMARKS,
         e.CustomerRemarks AS CUSTOMERREMARKS, fn_Bit(IFNULL(e.IsMachineFullyOperational, FALSE)) AS ISMACHINEFULLYOPERATIONAL,
         fn_Bit(IFNULL(e.IsSafetyFunctionsOperational, FALSE)) AS ISSAFETYFUNCTIONSOPERATIONAL, e.ReportIssueDate AS REPORTISSUEDATE,
         NULLIF(CONCAT_WS(' ', NULLIF(ct.FirstName, ''), NULLIF(ct.LastName, '')), '') AS ACCEPTANCECUSTOMERCONTACTNAME,
         (SELECT MAX(ts.TimesheetDate) FROM Timesheet ts WHERE ts.JobID = j.JobID AND ts.EngineerUID = e.EngineerUID) AS LASTTIMESHEETDATE,
         fn_JobCheckListChecked(j.JobID, 1) AS ISMANUALSCHECKED, fn_JobCheckListChecked(j.JobID, 2) AS ISACCTESTCHARTCHECKED,
         fn_JobCheckListChecked(j.JobID, 3) AS ISPARAMETERLISTCHECKED, fn_JobCheckListChecked(j.JobID, 4) AS ISNAMEPLATESCHECKED,
         fn_JobCheckListChecked(j.JobID, 5) AS ISTOOLKITCHECKED, fn_JobCheckListChecked(j.JobID, 6) AS ISTOOLINGCHECKED,
         fn_JobCheckListChecked(j.JobID, 7) AS ISOPTIONSCHECKED, fn_JobCheckListChecked(j.JobID, 8) AS ISDATAPARAMETERSBACKEDUPCHECKED,
         fn_JobCheckListChecked(j.JobID, 9) AS ISMCBOLTEDDOWNCHECKED, fn_JobCheckListChecked(j.JobID, 10) AS ISMACHINEFULLYCLEANEDCHECKED,
         fn_JobCheckListChecked(j.JobID, 11) AS ISMACHINEFULLYOPERATIONALCHECKED,
         fn_JobCheckListChecked(j.JobID, 12) AS ISSAFETYFUNCTIONSOPERATIONALCHECKED,
         fn_JobCheckListChecked(j.JobID, 13) AS ISOPERATIONPANELCHECKED, fn_JobCheckListChecked(j.JobID, 14) AS ISDISPLAYSCREENSCHECKED,
         fn_JobCheckListChecked(j.JobID, 15) AS ISSAFETYOPERATIONSCHECKED,
         fn_JobCheckListChecked(j.JobID, 16) AS ISTOOLEYETOOLLENGTHCALIBRATIONCHECKED,
         fn_JobCheckListChecked(j.JobID, 17) AS ISTOOLSETTINGCHECKED, fn_JobCheckListChecked(j.JobID, 18) AS ISPROGRAMMINGASSISTANCECHECKED,
         fn_JobCheckListChecked(j.JobID, 19) AS ISMACHINECOMPONENTSETUPCHECKED,
         fn_JobCheckListChecked(j.JobID, 20) AS ISMACHININGOFCOMPONENTCHECKED,
         fn_JobCheckListChecked(j.JobID, 21) AS ISCOOLANTANDOILREFILPOINTSCHECKED,
         fn_JobCheckListChecked(j.JobID, 22) AS ISCOOLANTSYSTEMCHECKED, fn_JobCheckListChecked(j.JobID, 23) AS ISALARMPROCEDURECHECKED,
         fn_JobCheckListChecked(j.JobID, 24) AS ISDIAGNOSTICPROCEDURECHECKED, fn_JobCheckListChecked(j.JobID, 25) AS ISRELATIVEPARAMETERCHECKED,
         fn_JobCheckListChecked(j.JobID, 26) AS ISPROBINGSYSTEMCHECKED,
         fn_MachineInstallationValue(j.MachineID, 1) AS ISXZVALUELATHE, fn_MachineInstallationValue(j.MachineID, 2) AS ISXYVALUELATHE,
         fn_MachineInstallationValue(j.MachineID, 3) AS ISYZVALUELATHE,
         fn_MachineInstallationValue(j.MachineID, 4) AS ISYZVALUEMACHININGCENTRE,
         fn_MachineInstallationValue(j.MachineID, 5) AS ISXZVALUEMACHININGCENTRE,
         fn_MachineInstallationValue(j.MachineID, 6) AS ISXYVALUEMACHININGCENTRE,
         fn_MachineInstallationValue(j.MachineID, 7) AS ISYVALUEMACHININGCENTRE,
         fn_MachineInstallationValue(j.MachineID, 8) AS ISXVALUEMACHININGCENTRE
  FROM Job j
  LEFT JOIN JobType t ON t.JobTypeID = j.JobTypeID
  LEFT JOIN JobStatus s ON s.JobStatusID = fn_JobStatusID(j.JobID)
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  LEFT JOIN Address a ON a.AddressID = c.MainAddressID
  LEFT JOIN Machine m ON m.MachineID = j.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN MachineControlSystem cs ON cs.MachineControlSystemID = m.MachineControlSystemID
  LEFT JOIN JobEngineer e ON e.JobID = j.JobID AND e.EngineerUID = EngineerUID
  LEFT JOIN DBUser u ON u.DBUserID = e.EngineerUID
  LEFT JOIN Contact ct ON ct.ContactID = e.AcceptanceCustomerContactID
  WHERE j.JobID = JobID;
END$$

-- Engineers ----------------------------------------------------------------------------------

CREATE PROCEDURE usp_GetJobEngineer(IN JobEngineerID INT, IN JobID INT)
BEGIN
  SELECT e.JobEngineerID AS JOBENGINEERID, e.JobID AS JOBID, e.EngineerUID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME,
         e.AcceptanceCustomerContactID AS ACCEPTANCECUSTOMERCONTACTID, e.EngineerRemarks AS ENGINEERREMARKS,
         e.CustomerRemarks AS CUSTOMERREMARKS, e.IsMachineFullyOperational AS ISMACHINEFULLYOPERATIONAL,
         e.IsSafetyFunctionsOperational AS ISSAFETYFUNCTIONSOPERATIONAL, e.ReportIssueDate AS REPORTISSUEDATE
  FROM JobEngineer e
  JOIN DBUser u ON u.DBUserID = e.EngineerUID
  WHERE (JobEngineerID IS NULL OR e.JobEngineerID = JobEngineerID)
    AND (JobID IS NULL OR e.JobID = JobID)
  ORDER BY u.DisplayName;
END$$

-- Adds an engineer to a call (JobEngineerID Null) or saves the engineer's sign-off.
CREATE PROCEDURE usp_SaveJobEngineer(IN AcceptanceCustomerContactID INT, IN CustomerRemarks TEXT, IN EngineerRemarks TEXT,
  IN EngineerUID INT, IN IsMachineFullyOperational BOOLEAN, IN IsSafetyFunctionsOperational BOOLEAN, INOUT JobEngineerID INT,
  IN JobID INT, IN ReportIssueDate DATE)
BEGIN
  IF EngineerUID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select an Engineer.';
  END IF;
  CALL usp_Job_CheckNotClosed(JobID);
  IF EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = JobID AND e.EngineerUID = EngineerUID
             AND (JobEngineerID IS NULL OR e.JobEngineerID <> JobEngineerID)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This engineer is already on the service call.';
  END IF;
  IF JobEngineerID IS NULL THEN
    INSERT INTO JobEngineer (JobID, EngineerUID, AcceptanceCustomerContactID, EngineerRemarks, CustomerRemarks,
      IsMachineFullyOperational, IsSafetyFunctionsOperational, ReportIssueDate)
    VALUES (JobID, EngineerUID, AcceptanceCustomerContactID, EngineerRemarks, CustomerRemarks, IFNULL(IsMachineFullyOperational, FALSE),
            IFNULL(IsSafetyFunctionsOperational, FALSE), ReportIssueDate);
    SET JobEngineerID = LAST_INSERT_ID();
  ELSE
    UPDATE JobEngineer e
    SET e.EngineerUID = EngineerUID, e.AcceptanceCustomerContactID = AcceptanceCustomerContactID,
        e.EngineerRemarks = EngineerRemarks, e.CustomerRemarks = CustomerRemarks,
        e.IsMachineFullyOperational = IFNULL(IsMachineFullyOperational, FALSE),
        e.IsSafetyFunctionsOperational = IFNULL(IsSafetyFunctionsOperational, FALSE), e.ReportIssueDate = ReportIssueDate
    WHERE e.JobEngineerID = JobEngineerID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJobEngineer(IN JobEngineerID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM JobEngineer e JOIN Timesheet t ON t.JobID = e.JobID AND t.EngineerUID = e.EngineerUID
             WHERE e.JobEngineerID = JobEngineerID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This engineer has timesheet entries on the service call and cannot be removed.';
  END IF;
  DELETE FROM JobEngineer WHERE JobEngineer.JobEngineerID = JobEngineerID;
END$$

CREATE PROCEDURE usp_GetJobEngineer_List(IN JobID INT)
BEGIN
  SELECT e.JobID AS JOBID, e.EngineerUID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME
  FROM JobEngineer e
  JOIN DBUser u ON u.DBUserID = e.EngineerUID
  WHERE e.JobID = JobID
  ORDER BY u.DisplayName;
END$$

-- The engineers of a call with their total work and travel hours.
CREATE PROCEDURE usp_GetTimesheetSummary(IN JobID INT)
BEGIN
  SELECT e.JobEngineerID AS JOBENGINEERID, e.JobID AS JOBID, e.EngineerUID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME,
         fn_HoursText((SELECT SUM(t.WorkHours) FROM Timesheet t WHERE t.JobID = e.JobID AND t.EngineerUID = e.EngineerUID)) AS TOTALWORKHOURSTEXT,
         fn_HoursText((SELECT SUM(t.TravelHours) FROM Timesheet t WHERE t.JobID = e.JobID AND t.EngineerUID = e.EngineerUID)) AS TOTALTRAVELHOURSTEXT,
         IF(e.IsReportIssued, 'Yes', 'No') AS ISREPORTISSUEDTEXT
  FROM JobEngineer e
  JOIN DBUser u ON u.DBUserID = e.EngineerUID
  WHERE e.JobID = JobID
  ORDER BY u.DisplayName;
END$$

-- Check lists, operators and demonstration items -------------------------------------------

CREATE PROCEDURE usp_GetJobCheckList(IN JobID INT)
BEGIN
  SELECT c.JobChecklistID AS JOBCHECKLISTID, c.JobID AS JOBID, i.CheckListItemName AS CHECKLISTITEMNAME,
         c.IsChecked AS ISCHECKED, i.IsActive AS ISACTIVE
  FROM JobCheckList c
  JOIN CheckListItem i ON i.CheckListItemID = c.CheckListItemID
  WHERE c.JobID = JobID
  ORDER BY i.CheckListItemID;
END$$

CREATE PROCEDURE usp_SaveJobCheckList(INOUT JobChecklistID INT, IN IsChecked BOOLEAN)
BEGIN
  DECLARE jobID INT DEFAULT (SELECT c.JobID FROM JobCheckList c WHERE c.JobChecklistID = JobChecklistID);
  IF jobID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This check list item no longer exists.';
  END IF;
  CALL usp_Job_CheckNotClosed(jobID);
  UPDATE JobCheckList c SET c.IsChecked = IFNULL(IsChecked, FALSE) WHERE c.JobChecklistID = JobChecklistID;
END$$

CREATE PROCEDURE usp_DeleteJobCheckList(IN JobChecklistID INT)
BEGIN
  CALL usp_Job_CheckNotClosed((SELECT c.JobID FROM JobCheckList c WHERE c.JobChecklistID = JobChecklistID));
  DELETE FROM JobCheckList WHERE JobCheckList.JobChecklistID = JobChecklistID;
END$$

-- Copies the active check list items of the call's type that the call does not have yet.
CREATE PROCEDURE usp_ProcessJobChecklist_Update(IN JobID INT)
BEGIN
  INSERT INTO JobCheckList (JobID, CheckListItemID)
  SELECT j.JobID, i.CheckListItemID
  FROM Job j
  JOIN CheckListItem i ON i.JobTypeID = j.JobTypeID AND i.IsActive
  WHERE j.JobID = JobID
    AND NOT EXISTS (SELECT 1 FROM JobCheckList c WHERE c.JobID = j.JobID AND c.CheckListItemID = i.CheckListItemID);
END$$

CREATE PROCEDURE usp_GetJobOperator(IN JobID INT)
BEGIN
  SELECT o.OperatorID AS OPERATORID, o.JobID AS JOBID, o.OperatorName AS OPERATORNAME
  FROM JobOperator o WHERE o.JobID = JobID ORDER BY o.OperatorID;
END$$

CREATE PROCEDURE usp_SaveJobOperator(IN JobID INT, INOUT OperatorID INT, IN OperatorName VARCHAR(100))
BEGIN
  IF NULLIF(TRIM(OperatorName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Operator''s name.';
  END IF;
  CALL usp_Job_CheckNotClosed(JobID);
  IF OperatorID IS NULL THEN
    INSERT INTO JobOperator (JobID, OperatorName) VALUES (JobID, TRIM(OperatorName));
    SET OperatorID = LAST_INSERT_ID();
  ELSE
    UPDATE JobOperator o SET o.OperatorName = TRIM(OperatorName) WHERE o.OperatorID = OperatorID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteJobOperator(IN OperatorID INT)
BEGIN
  DELETE FROM JobOperator WHERE JobOperator.OperatorID = OperatorID;
END$$

CREATE PROCEDURE usp_GetAdditionalDemoItem(IN JobID INT)
BEGIN
  SELECT d.AdditionalDemoItemID AS ADDITIONALDEMOITEMID, d.JobID AS JOBID, d.AdditionalDemoItemName AS ADDITIONALDEMOITEMNAME
  FROM AdditionalDemoItem d WHERE d.JobID = JobID ORDER BY d.AdditionalDemoItemID;
END$$

CREATE PROCEDURE usp_SaveAdditionalDemoItem(INOUT AdditionalDemoItemID INT, IN AdditionalDemoItemName VARCHAR(100), IN JobID INT)
BEGIN
  IF NULLIF(TRIM(AdditionalDemoItemName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the item demonstrated.';
  END IF;
  CALL usp_Job_CheckNotClosed(JobID);
  IF AdditionalDemoItemID IS NULL THEN
    INSERT INTO AdditionalDemoItem (JobID, AdditionalDemoItemName) VALUES (JobID, TRIM(AdditionalDemoItemName));
    SET AdditionalDemoItemID = LAST_INSERT_ID();
  ELSE
    UPDATE AdditionalDemoItem d SET d.AdditionalDemoItemName = TRIM(AdditionalDemoItemName)
    WHERE d.AdditionalDemoItemID = AdditionalDemoItemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteAdditionalDemoItem(IN AdditionalDemoItemID INT)
BEGIN
  DELETE FROM AdditionalDemoItem WHERE AdditionalDemoItem.AdditionalDemoItemID = AdditionalDemoItemID;
END$$

-- PM service -----------------------------------------------------------------------------------

-- The PM lines of a call, of one section or one line when given. The action values are the
-- action types, which the PM service report prints for calls recorded before the ticks.
CREATE PROCEDURE usp_GetJobPMService_Details(IN JobID INT, IN PMLineID INT, IN PMSectionID INT)
BEGIN
  SELECT a.PMActionID AS PMACTIONID, a.JobID AS JOBID, l.PMLineID AS PMLINEID, l.PMLineName AS PMLINENAME,
         l.PMSectionID AS PMSECTIONID, s.PMSectionName AS PMSECTIONNAME,
         a.IsCheckAdjust AS ISCHECKADJUST, a.IsClean AS ISCLEAN, a.IsReplace AS ISREPLACE,
         a.CheckAdjustActionTypeID AS CHECKADJUSTACTIONTYPEID, a.CleanActionTypeID AS CLEANACTIONTYPEID,
         a.ReplaceActionTypeID AS REPLACEACTIONTYPEID, a.FurtherActionTypeID AS FURTHERACTIONTYPEID,
         a.CheckAdjustActionTypeID AS CHECKACTIONVALUE, a.CleanActionTypeID AS CLEANACTIONVALUE,
         a.ReplaceActionTypeID AS REPLACEACTIONVALUE, a.FurtherActionTypeID AS FURTHERACTIONVALUE, a.Notes AS NOTES
  FROM PMAction a
  JOIN PMLine l ON l.PMLineID = a.PMLineID
  LEFT JOIN PMSection s ON s.PMSectionID = l.PMSectionID
  WHERE a.JobID = JobID
    AND (PMLineID IS NULL OR l.PMLineID = PMLineID)
    AND (PMSectionID IS NULL OR l.PMSectionID = PMSectionID)
  ORDER BY l.PMSectionID, l.PMLineID;
END$$

-- With PMActionID: saves that PM line of the call. Without: copies every active PM line the call
-- does not have yet onto it, with the values given.
CREATE PROCEDURE usp_ProcessPMAction_Update(IN CheckAdjustActionTypeID INT, IN CleanActionTypeID INT, IN FurtherActionTypeID INT,
  IN IsCheckAdjust BOOLEAN, IN IsClean BOOLEAN, IN IsReplace BOOLEAN, IN JobID INT, IN Notes VARCHAR(500), INOUT PMActionID INT,
  IN ReplaceActionTypeID INT)
BEGIN
  CALL usp_Job_CheckNotClosed(JobID);
  IF PMActionID IS NULL THEN
    INSERT INTO PMAction (JobID, PMLineID, IsCheckAdjust, IsClean, IsReplace, CheckAdjustActionTypeID, CleanActionTypeID,
      ReplaceActionTypeID, FurtherActionTypeID, Notes)
    SELECT JobID, l.PMLineID, IFNULL(IsCheckAdjust, FALSE), IFNULL(IsClean, FALSE), IFNULL(IsReplace, FALSE),
           IFNULL(CheckAdjustActionTypeID, 1), IFNULL(CleanActionTypeID, 1), IFNULL(ReplaceActionTypeID, 1),
           IFNULL(FurtherActionTypeID, 1), Notes
    FROM PMLine l
    WHERE l.IsActive AND NOT EXISTS (SELECT 1 FROM PMAction a WHERE a.JobID = JobID AND a.PMLineID = l.PMLineID);
  ELSE
    UPDATE PMAction a
    SET a.IsCheckAdjust = IFNULL(IsCheckAdjust, FALSE), a.IsClean = IFNULL(IsClean, FALSE), a.IsReplace = IFNULL(IsReplace, FALSE),
        a.CheckAdjustActionTypeID = IFNULL(CheckAdjustActionTypeID, 1), a.CleanActionTypeID = IFNULL(CleanActionTypeID, 1),
        a.ReplaceActionTypeID = IFNULL(ReplaceActionTypeID, 1), a.FurtherActionTypeID = IFNULL(FurtherActionTypeID, 1),
        a.Notes = Notes
    WHERE a.PMActionID = PMActionID;
  END IF;
END$$

-- Installation levels ------------------------------------------------------------------------

-- Every level of the machine kind, with the machine's value when one is recorded.
CREATE PROCEDURE usp_GetMachineInstallationDetails(IN MachineID INT, IN MachineInstallationTypeID INT)
BEGIN
  SELECT MachineID AS MACHINEID, i.MachineInstallationID AS MACHINEINSTALLATIONID,
         k.MachineInstallationKeyID AS MACHINEINSTALLATIONKEYID, k.MachineInstallationKeyName AS MACHINEINSTALLATIONKEYNAME,
         k.MachineInstallationTypeID AS MACHINEINSTALLATIONTYPEID, i.MachineInstallationValue AS MACHINEINSTALLATIONVALUE
  FROM MachineInstallationKey k
  LEFT JOIN MachineInstallation i ON i.MachineInstallationKeyID = k.MachineInstallationKeyID AND i.MachineID = MachineID
  WHERE (MachineInstallationTypeID IS NULL OR k.MachineInstallationTypeID = MachineInstallationTypeID)
  ORDER BY k.MachineInstallationKeyID;
END$$

CREATE PROCEDURE usp_SaveMachineInstallation(IN MachineID INT, INOUT MachineInstallationID INT, IN MachineInstallationKeyID INT,
  IN MachineInstallationValue VARCHAR(50))
BEGIN
  INSERT INTO MachineInstallation (MachineID, MachineInstallationKeyID, MachineInstallationValue)
  VALUES (MachineID, MachineInstallationKeyID, NULLIF(TRIM(MachineInstallationValue), ''))
  ON DUPLICATE KEY UPDATE MachineInstallationValue = NULLIF(TRIM(VALUES(MachineInstallationValue)), '');
  SET MachineInstallationID = (SELECT i.MachineInstallationID FROM MachineInstallation i
                               WHERE i.MachineID = MachineID AND i.MachineInstallationKeyID = MachineInstallationKeyID);
END$$

-- Timesheets -----------------------------------------------------------------------------------

-- Timesheet entries of a call, of an engineer on it, or one entry; times and hours also as times
-- of day for the time pickers.
CREATE PROCEDURE usp_GetTimesheet(IN EngineerUID INT, IN JobID INT, IN TimesheetID INT)
BEGIN
  SELECT t.TimesheetID AS TIMESHEETID, t.JobID AS JOBID, j.ClientID AS CLIENTID, j.MachineID AS MACHINEID,
         t.EngineerUID AS ENGINEERUID, t.TimesheetDate AS TIMESHEETDATE, t.TimeIn AS TIMEIN, t.TimeOut AS TIMEOUT,
         TIME(t.TimeIn) AS TIMEINTIME, TIME(t.TimeOut) AS TIMEOUTTIME, t.WorkHours AS WORKHOURS, t.TravelHours AS TRAVELHOURS,
         SEC_TO_TIME(ROUND(t.WorkHours * 3600)) AS WORKHOURSTIME, SEC_TO_TIME(ROUND(t.TravelHours * 3600)) AS TRAVELHOURSTIME
  FROM Timesheet t
  JOIN Job j ON j.JobID = t.JobID
  WHERE (TimesheetID IS NULL OR t.TimesheetID = TimesheetID)
    AND (JobID IS NULL OR t.JobID = JobID)
    AND (EngineerUID IS NULL OR t.EngineerUID = EngineerUID)
  ORDER BY t.TimesheetDate, t.TimeIn;
END$$

-- Saves an entry; the engineer must be on the call. The times keep their time of day on the
-- entry's date.
CREATE PROCEDURE usp_SaveTimesheet(IN EngineerUID INT, IN JobID INT, IN TimeIn DATETIME, IN TimeOut DATETIME, IN TimesheetDate DATE,
  INOUT TimesheetID INT, IN TravelHours DECIMAL(6,2), IN WorkHours DECIMAL(6,2))
BEGIN
  IF JobID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Service Call.';
  END IF;
  IF EngineerUID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select an Engineer.';
  END IF;
  IF TimesheetDate IS NULL OR TimeIn IS NULL OR TimeOut IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Date, Time In and Time Out.';
  END IF;
  IF WorkHours IS NULL OR TravelHours IS NULL OR WorkHours < 0 OR TravelHours < 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Work Time and Travel Time.';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM JobEngineer e WHERE e.JobID = JobID AND e.EngineerUID = EngineerUID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The engineer is not on this service call.';
  END IF;
  CALL usp_Job_CheckNotClosed(JobID);
  IF TimesheetID IS NULL THEN
    INSERT INTO Timesheet (JobID, EngineerUID, TimesheetDate, TimeIn, TimeOut, WorkHours, TravelHours)
    VALUES (JobID, EngineerUID, TimesheetDate, TIMESTAMP(TimesheetDate, TIME(TimeIn)), TIMESTAMP(TimesheetDate, TIME(TimeOut)),
            WorkHours, TravelHours);
    SET TimesheetID = LAST_INSERT_ID();
  ELSE
    UPDATE Timesheet t
    SET t.JobID = JobID, t.EngineerUID = EngineerUID, t.TimesheetDate = TimesheetDate,
        t.TimeIn = TIMESTAMP(TimesheetDate, TIME(TimeIn)), t.TimeOut = TIMESTAMP(TimesheetDate, TIME(TimeOut)),
        t.WorkHours = WorkHours, t.TravelHours = TravelHours
    WHERE t.TimesheetID = TimesheetID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteTimesheet(IN TimesheetID INT)
BEGIN
  CALL usp_Job_CheckNotClosed((SELECT t.JobID FROM Timesheet t WHERE t.TimesheetID = TimesheetID));
  DELETE FROM Timesheet WHERE Timesheet.TimesheetID = TimesheetID;
END$$

CREATE PROCEDURE usp_GetTimesheetList(IN FromDate DATE, IN ToDate DATE, IN ClientID INT, IN EngineerUID INT, IN JobNumber INT,
  IN MachineID INT)
BEGIN
  SELECT t.TimesheetID AS TIMESHEETID, t.TimesheetDate AS TIMESHEETDATE, t.TimeIn AS TIMEIN, t.TimeOut AS TIMEOUT,
         fn_HoursText(t.WorkHours) AS WORKHOURSTEXT, fn_HoursText(t.TravelHours) AS TRAVELHOURSTEXT,
         t.EngineerUID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME, j.JobNumber AS JOBNUMBER,
         fn_FullJobNumber(j.JobNumber) AS FULLJOBNUMBER, jt.JobTypeName AS JOBTYPENAME, j.ClientID AS CLIENTID,
         c.ClientName AS CLIENTNAME, j.MachineID AS MACHINEID, fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME
  FROM Timesheet t
  JOIN Job j ON j.JobID = t.JobID
  LEFT JOIN JobType jt ON jt.JobTypeID = j.JobTypeID
  LEFT JOIN Client c ON c.ClientID = j.ClientID
  LEFT JOIN Machine m ON m.MachineID = j.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN DBUser u ON u.DBUserID = t.EngineerUID
  WHERE (FromDate IS NULL OR t.TimesheetDate >= FromDate)
    AND (ToDate IS NULL OR t.TimesheetDate <= ToDate)
    AND (ClientID IS NULL OR j.ClientID = ClientID)
    AND (EngineerUID IS NULL OR t.EngineerUID = EngineerUID)
    AND (JobNumber IS NULL OR j.JobNumber = JobNumber)
    AND (MachineID IS NULL OR j.MachineID = MachineID)
  ORDER BY t.TimesheetDate DESC, t.TimeIn DESC;
END$$

DELIMITER ;
