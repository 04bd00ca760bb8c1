-- MIRELIA database, issues area: issues raised against a client's machine and the actions taken
-- on them (each action optionally on a service call), with the procedures of the issue screens,
-- the action editors and the service call's machine-issue grid and issue report.
-- An issue's number is given on its first save. Its status (Enums.IssueStatus) starts Open,
-- becomes In Progress when an action is recorded, and Complete when the issue is closed, which
-- also sets its completed date and user; re-opening clears them again.
-- An issue's service call is the one of its latest action that names one.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Issue (
  IssueID          INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  IssueNumber      INT           NOT NULL UNIQUE,
  MachineID        INT           NOT NULL REFERENCES Machine (MachineID),
  IssueTitle       VARCHAR(500)  NOT NULL,
  IssueDetails     VARCHAR(2500) NULL,
  ActionPriorityID INT           NULL REFERENCES ActionPriority (ActionPriorityID),
  IssueStatusID    INT           NOT NULL DEFAULT 1 REFERENCES IssueStatus (IssueStatusID),
  DueDate          DATE          NULL,
  AddedDateTime    DATETIME      NOT NULL DEFAULT CURRENT_TIMESTAMP,
  AddedByUID       INT           NULL REFERENCES DBUser (DBUserID),
  CompletedDate    DATE          NULL,
  CompletedByUID   INT           NULL REFERENCES DBUser (DBUserID)
);

-- An action with no issue is a note on a service call that is not related to an issue.
CREATE TABLE IssueAction (
  ActionID      INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  IssueID       INT           NULL REFERENCES Issue (IssueID),
  JobID         INT           NULL REFERENCES Job (JobID),
  ActionDetails VARCHAR(2000) NULL,
  AddedByUID    INT           NULL REFERENCES DBUser (DBUserID),
  AddedDateTime DATETIME      NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- "Issue 12 - Spindle noise": how an issue is named in combos and subtitles.
CREATE FUNCTION fn_IssueFullTitle(IssueID INT) RETURNS VARCHAR(520) READS SQL DATA
BEGIN
  RETURN (SELECT CONCAT('Issue ', i.IssueNumber, ' - ', i.IssueTitle) FROM Issue i WHERE i.IssueID = IssueID);
END$$

-- Enums.TrafficLight: Green when complete, Red when past its due date, else Amber.
CREATE FUNCTION fn_IssueTrafficLightID(IssueStatusID INT, DueDate DATE) RETURNS INT DETERMINISTIC
BEGIN
  RETURN CASE WHEN IssueStatusID = 4 THEN 1 WHEN DueDate < CURDATE() THEN 3 ELSE 2 END;
END$$

-- The service call of the issue's latest action that names one.
CREATE FUNCTION fn_IssueJobID(IssueID INT) RETURNS INT READS SQL DATA
BEGIN
  RETURN (SELECT a.JobID FROM IssueAction a WHERE a.IssueID = IssueID AND a.JobID IS NOT NULL
          ORDER BY a.AddedDateTime DESC, a.ActionID DESC LIMIT 1);
END$$

CREATE PROCEDURE usp_GetIssue(IN IssueID INT)
BEGIN
  SELECT i.IssueID AS ISSUEID, i.IssueNumber AS ISSUENUMBER, i.IssueTitle AS ISSUETITLE,
         fn_IssueFullTitle(i.IssueID) AS ISSUEFULLTITLE, i.IssueDetails AS ISSUEDETAILS,
         i.ActionPriorityID AS ACTIONPRIORITYID, s.IssueStatusName AS ISSUESTATUSNAME, i.DueDate AS DUEDATE,
         i.AddedDateTime AS ADDEDDATETIME, au.DisplayName AS ADDEDBYUSERDISPLAYNAME,
         i.CompletedDate AS COMPLETEDDATE, cu.DisplayName AS COMPLETEDBYUSERDISPLAYNAME,
         fn_Bit(i.IssueStatusID = 4) AS ISCOMPLETE, fn_Bit(i.IssueStatusID <> 4) AS ISNOTCOMPLETE,
         i.MachineID AS MACHINEID, fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME,
         c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         fn_IssueTrafficLightID(i.IssueStatusID, i.DueDate) AS TRAFFICLIGHTID
  FROM Issue i
  JOIN Machine m ON m.MachineID = i.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN SalesOrder so ON so.SalesOrderID = m.SalesOrderID
  LEFT JOIN Client c ON c.ClientID = so.ClientID
  LEFT JOIN IssueStatus s ON s.IssueStatusID = i.IssueStatusID
  LEFT JOIN DBUser au ON au.DBUserID = i.AddedByUID
  LEFT JOIN DBUser cu ON cu.DBUserID = i.CompletedByUID
  WHERE i.IssueID = IssueID;
END$$

CREATE PROCEDURE usp_SaveIssue(IN ActionPriorityID INT, IN DueDate DATE, IN IssueDetails VARCHAR(2500), INOUT IssueID INT,
  IN IssueTitle VARCHAR(500), IN MachineID INT)
BEGIN
  IF MachineID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Machine.';
  END IF;
  IF NULLIF(TRIM(IssueTitle), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter an Issue Title.';
  END IF;
  IF IssueID IS NULL THEN
    INSERT INTO Issue (IssueNumber, MachineID, IssueTitle, IssueDetails, ActionPriorityID, DueDate, AddedByUID)
    SELECT IFNULL(MAX(x.IssueNumber), 0) + 1, MachineID, TRIM(IssueTitle), IssueDetails, ActionPriorityID, DueDate,
           fn_SessionDBUserID()
    FROM Issue x;
    SET IssueID = LAST_INSERT_ID();
  ELSE
    UPDATE Issue i
    SET i.MachineID = MachineID, i.IssueTitle = TRIM(IssueTitle), i.IssueDetails = IssueDetails,
        i.ActionPriorityID = ActionPriorityID, i.DueDate = DueDate
    WHERE i.IssueID = IssueID;
  END IF;
END$$

-- Deletes the issue with its actions.
CREATE PROCEDURE usp_DeleteIssue(IN IssueID INT)
BEGIN
  DELETE FROM IssueAction WHERE IssueAction.IssueID = IssueID;
  DELETE FROM Issue WHERE Issue.IssueID = IssueID;
END$$

CREATE PROCEDURE usp_ProcessIssue_Close(IN IssueID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Issue i WHERE i.IssueID = IssueID AND i.IssueStatusID = 4) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This issue is already closed.';
  END IF;
  UPDATE Issue i SET i.IssueStatusID = 4, i.CompletedDate = CURDATE(), i.CompletedByUID = fn_SessionDBUserID()
  WHERE i.IssueID = IssueID;
END$$

CREATE PROCEDURE usp_ProcessIssue_ReOpen(IN IssueID INT)
BEGIN
  UPDATE Issue i
  SET i.IssueStatusID = IF(EXISTS (SELECT 1 FROM IssueAction a WHERE a.IssueID = i.IssueID), 3, 1),
      i.CompletedDate = NULL, i.CompletedByUID = NULL
  WHERE i.IssueID = IssueID AND i.IssueStatusID = 4;
END$$

-- Filters: each when given; FilterIssueStatusID is an Enums.IssueStatus value, -1 = all but
-- Complete. The region is that of the client's main address.
CREATE PROCEDURE usp_GetIssue_List(IN ActionPriorityID INT, IN ClientID INT, IN IssueNumber INT, IN JobID INT, IN MachineID INT,
  IN RegionID INT, IN FilterIssueStatusID INT)
BEGIN
  SELECT x.*, j.JobDate AS JOBDATE, fn_FullJobNumber(j.JobNumber) AS FULLJOBNUMBER,
         fn_Bit(x.JOBID IS NOT NULL) AS HASJOB, fn_Bit(x.JOBID IS NULL) AS HASNOJOB,
         (SELECT GROUP_CONCAT(u.DisplayName ORDER BY u.DisplayName SEPARATOR ', ') FROM JobEngineer je
          JOIN DBUser u ON u.DBUserID = je.EngineerUID WHERE je.JobID = x.JOBID) AS ENGINEERUSERDISPLAYNAME
  FROM (
    SELECT i.IssueID AS ISSUEID, i.IssueNumber AS ISSUENUMBER, i.IssueTitle AS ISSUETITLE,
           LEFT(i.IssueTitle, 100) AS SHORTISSUETITLE, i.IssueDetails AS ISSUEDETAILS,
           i.ActionPriorityID AS ACTIONPRIORITYID, p.ActionPriorityName AS ACTIONPRIORITYNAME,
           s.IssueStatusName AS ISSUESTATUSNAME, i.AddedDateTime AS ADDEDDATETIME, i.DueDate AS DUEDATE,
           i.CompletedDate AS COMPLETEDDATE, cu.DisplayName AS COMPLETEDBYUSERDISPLAYNAME,
           c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, i.MachineID AS MACHINEID,
           mm.MachineModelNumber AS MACHINEMODELNAME, m.SerialNo AS SERIALNO,
           r.RegionID AS REGIONID, r.RegionName AS REGIONNAME, fn_IssueJobID(i.IssueID) AS JOBID,
           fn_IssueTrafficLightID(i.IssueStatusID, i.DueDate) AS TRAFFICLIGHTID, FilterIssueStatusID AS FILTERISSUESTATUSID
    FROM Issue i
    JOIN Machine m ON m.MachineID = i.MachineID
    LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
    LEFT JOIN SalesOrder so ON so.SalesOrderID = m.SalesOrderID
    LEFT JOIN Client c ON c.ClientID = so.ClientID
    LEFT JOIN Address ma ON ma.AddressID = c.MainAddressID
    LEFT JOIN Region r ON r.RegionID = fn_PostcodeRegionID(ma.Postcode)
    LEFT JOIN ActionPriority p ON p.ActionPriorityID = i.ActionPriorityID
    LEFT JOIN IssueStatus s ON s.IssueStatusID = i.IssueStatusID
    LEFT JOIN DBUser cu ON cu.DBUserID = i.CompletedByUID
    WHERE (ActionPriorityID IS NULL OR i.ActionPriorityID = ActionPriorityID)
      AND (ClientID IS NULL OR c.ClientID = ClientID)
      AND (IssueNumber IS NULL OR i.IssueNumber = IssueNumber)
      AND (MachineID IS NULL OR i.MachineID = MachineID)
      AND (FilterIssueStatusID IS NULL OR i.IssueStatusID = FilterIssueStatusID
           OR (FilterIssueStatusID = -1 AND i.IssueStatusID <> 4))
  ) x
  LEFT JOIN Job j ON j.JobID = x.JOBID
  WHERE (JobID IS NULL OR x.JOBID = JobID)
    AND (RegionID IS NULL OR x.REGIONID = RegionID)
  ORDER BY x.ISSUENUMBER DESC;
END$$

-- The issues of a machine for the combos (FilterIssueStatusID as in usp_GetIssue_List).
CREATE PROCEDURE usp_GetIssue_SimpleList(IN IssueID INT, IN MachineID INT, IN FilterIssueStatusID INT)
BEGIN
  SELECT i.IssueID AS ISSUEID, i.IssueTitle AS ISSUETITLE, fn_IssueFullTitle(i.IssueID) AS ISSUEFULLTITLE,
         i.IssueDetails AS ISSUEDETAILS, i.ActionPriorityID AS ACTIONPRIORITYID, i.MachineID AS MACHINEID,
         FilterIssueStatusID AS FILTERISSUESTATUSID
  FROM Issue i
  WHERE (IssueID IS NULL OR i.IssueID = IssueID)
    AND (MachineID IS NULL OR i.MachineID = MachineID)
    AND (FilterIssueStatusID IS NULL OR i.IssueStatusID = FilterIssueStatusID
         OR (FilterIssueStatusID = -1 AND i.IssueStatusID <> 4))
  ORDER BY i.IssueNumber DESC;
END$$

CREATE PROCEDURE usp_GetIssueAction(IN ActionID INT)
BEGIN
  SELECT a.ActionID AS ACTIONID, a.ActionDetails AS ACTIONDETAILS, a.AddedByUID AS ADDEDBYUID, a.JobID AS JOBID,
         a.IssueID AS ISSUEID, i.IssueTitle AS ISSUETITLE, i.IssueDetails AS ISSUEDETAILS,
         i.ActionPriorityID AS ACTIONPRIORITYID, i.MachineID AS MACHINEID, so.ClientID AS CLIENTID,
         fn_IssueFullTitle(a.IssueID) AS SUBTITLETEXT
  FROM IssueAction a
  LEFT JOIN Issue i ON i.IssueID = a.IssueID
  LEFT JOIN Machine m ON m.MachineID = i.MachineID
  LEFT JOIN SalesOrder so ON so.SalesOrderID = m.SalesOrderID
  WHERE a.ActionID = ActionID;
END$$

-- An action with no engineer chosen is added by the user who records it. Recording an action
-- moves an Open issue to In Progress.
CREATE PROCEDURE usp_SaveIssueAction(IN ActionDetails VARCHAR(2000), INOUT ActionID INT, IN AddedByUID INT, IN IssueID INT,
  IN JobID INT)
BEGIN
  IF ActionID IS NULL THEN
    INSERT INTO IssueAction (IssueID, JobID, ActionDetails, AddedByUID)
    VALUES (IssueID, JobID, ActionDetails, IFNULL(AddedByUID, fn_SessionDBUserID()));
    SET ActionID = LAST_INSERT_ID();
  ELSE
    UPDATE IssueAction a
    SET a.IssueID = IssueID, a.JobID = JobID, a.ActionDetails = ActionDetails,
        a.AddedByUID = IFNULL(AddedByUID, a.AddedByUID)
    WHERE a.ActionID = ActionID;
  END IF;
  UPDATE Issue i SET i.IssueStatusID = 3 WHERE i.IssueID = IssueID AND i.IssueStatusID = 1;
END$$

CREATE PROCEDURE usp_DeleteIssueAction(IN ActionID INT)
BEGIN
  DELETE FROM IssueAction WHERE IssueAction.ActionID = ActionID;
END$$

-- Actions of an issue or of a service call, newest first; IsNotRelatedToIssue True = only the
-- actions with no issue.
CREATE PROCEDURE usp_GetIssueAction_List(IN IsNotRelatedToIssue BOOLEAN, IN IssueID INT, IN JobID INT)
BEGIN
  SELECT a.ActionID AS ACTIONID, a.IssueID AS ISSUEID, a.JobID AS JOBID, a.ActionDetails AS ACTIONDETAILS,
         LEFT(a.ActionDetails, 100) AS SHORTACTIONDETAILS, a.AddedDateTime AS ADDEDDATETIME,
         u.DisplayName AS ADDEDBYUSERDISPLAYNAME, s.IssueStatusName AS ISSUESTATUSNAME,
         fn_Bit(a.IssueID IS NULL) AS ISNOTRELATEDTOISSUE
  FROM IssueAction a
  LEFT JOIN Issue i ON i.IssueID = a.IssueID
  LEFT JOIN IssueStatus s ON s.IssueStatusID = i.IssueStatusID
  LEFT JOIN DBUser u ON u.DBUserID = a.AddedByUID
  WHERE (NOT IFNULL(IsNotRelatedToIssue, FALSE) OR a.IssueID IS NULL)
    AND (IssueID IS NULL OR a.IssueID = IssueID)
    AND (JobID IS NULL OR a.JobID = JobID)
  ORDER BY a.AddedDateTime DESC, a.ActionID DESC;
END$$

-- The service call's machine-issue grid: the machine's open issues and those with an action on
-- the call, each with its latest action on the call when it has one.
CREATE PROCEDURE usp_GetMachineIssue(IN JobID INT, IN MachineID INT)
BEGIN
  SELECT x.*, LEFT(a.ActionDetails, 100) AS SHORTACTIONDETAILS,
         fn_Bit(x.ACTIONID IS NOT NULL) AS HASACTION, fn_Bit(x.ACTIONID IS NULL) AS HASNOACTION
  FROM (
    SELECT i.IssueID AS ISSUEID, i.IssueNumber AS ISSUENUMBER, LEFT(i.IssueTitle, 100) AS SHORTISSUETITLE,
           i.MachineID AS MACHINEID, JobID AS JOBID, p.ActionPriorityName AS ACTIONPRIORITYNAME,
           s.IssueStatusName AS ISSUESTATUSNAME, fn_IssueTrafficLightID(i.IssueStatusID, i.DueDate) AS TRAFFICLIGHTID,
           (SELECT a.ActionID FROM IssueAction a WHERE a.IssueID = i.IssueID AND a.JobID = JobID
            ORDER BY a.AddedDateTime DESC, a.ActionID DESC LIMIT 1) AS ACTIONID
    FROM Issue i
    LEFT JOIN ActionPriority p ON p.ActionPriorityID = i.ActionPriorityID
    LEFT JOIN IssueStatus s ON s.IssueStatusID = i.IssueStatusID
    WHERE i.MachineID = MachineID
  ) x
  JOIN Issue i ON i.IssueID = x.ISSUEID
  LEFT JOIN IssueAction a ON a.ActionID = x.ACTIONID
  WHERE i.IssueStatusID <> 4 OR x.ACTIONID IS NOT NULL
  ORDER BY x.ISSUENUMBER DESC;
END$$

-- The service call's issue report: per action on the call, the issue's complaint (title and
-- details), the action, and on an issue's last row what is still to be completed when it is
-- not closed.
CREATE PROCEDURE usp_GetJobIssueAction_Details(IN JobID INT)
BEGIN
  SELECT a.JobID AS JOBID, a.IssueID AS ISSUEID,
         CONCAT_WS('\r\n', i.IssueTitle, NULLIF(i.IssueDetails, '')) AS COMPLAINTTEXT,
         a.ActionDetails AS ACTIONTEXT,
         IF(i.IssueStatusID <> 4 AND ROW_NUMBER() OVER (PARTITION BY a.IssueID ORDER BY a.AddedDateTime DESC, a.ActionID DESC) = 1,
            i.IssueTitle, NULL) AS TOBECOMPLETEDTEXT
  FROM IssueAction a
  LEFT JOIN Issue i ON i.IssueID = a.IssueID
  WHERE a.JobID = JobID
  ORDER BY i.IssueNumber, a.AddedDateTime, a.ActionID;
END$$

DELIMITER ;

