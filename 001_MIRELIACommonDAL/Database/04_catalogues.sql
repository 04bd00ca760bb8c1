-- MIRELIA database, catalogues and lookups area: the Data Admin catalogues (regions, titles,
-- delivery options, machine control systems, ranges and models) with their Get, Save, Delete and
-- MergeDuplicate procedures, and the fixed lookups other areas fill their combos from (order
-- statuses, sale types, job types and statuses, issue statuses, action priorities, PM action types
-- and PM sections) with their Get procedures and seed rows (the values of the Enums of the same
-- names).

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Region (
  RegionID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RegionName VARCHAR(100) NOT NULL,
  IsActive   BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE Title (
  TitleID   INT         NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TitleName VARCHAR(50) NOT NULL,
  IsActive  BOOLEAN     NOT NULL DEFAULT TRUE
);

CREATE TABLE DeliveryOption (
  DeliveryOptionID        INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DeliveryOptionName      VARCHAR(100) NOT NULL,
  DeliveryOptionShortName VARCHAR(20)  NULL,
  IsActive                BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE MachineControlSystem (
  MachineControlSystemID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MachineControlSystemName VARCHAR(100) NOT NULL,
  IsActive                 BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE MachineRange (
  MachineRangeID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MachineRangeName VARCHAR(100) NOT NULL,
  IsActive         BOOLEAN      NOT NULL DEFAULT TRUE
);

CREATE TABLE MachineModel (
  MachineModelID     INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MachineModelNumber VARCHAR(100) NOT NULL,
  MachineRangeID     INT          NULL REFERENCES MachineRange (MachineRangeID),
  IsActive           BOOLEAN      NOT NULL DEFAULT TRUE
);

-- Enums.OrderStatus
CREATE TABLE OrderStatus (
  OrderStatusID   INT         NOT NULL PRIMARY KEY,
  OrderStatusName VARCHAR(50) NOT NULL
);

CREATE TABLE SaleType (
  SaleTypeID   INT         NOT NULL PRIMARY KEY,
  SaleTypeName VARCHAR(50) NOT NULL
);

-- Enums.JobType
CREATE TABLE JobType (
  JobTypeID   INT         NOT NULL PRIMARY KEY,
  JobTypeName VARCHAR(50) NOT NULL
);

-- Enums.JobStatus (the negative members are filters, not statuses)
CREATE TABLE JobStatus (
  JobStatusID   INT         NOT NULL PRIMARY KEY,
  JobStatusName VARCHAR(50) NOT NULL
);

-- Enums.IssueStatus (AllExceptComplete is a filter, not a status)
CREATE TABLE IssueStatus (
  IssueStatusID   INT         NOT NULL PRIMARY KEY,
  IssueStatusName VARCHAR(50) NOT NULL
);

-- Enums.ActionPriority
CREATE TABLE ActionPriority (
  ActionPriorityID   INT         NOT NULL PRIMARY KEY,
  ActionPriorityName VARCHAR(50) NOT NULL
);

-- Enums.PMActionType
CREATE TABLE PMActionType (
  PMActionTypeID   INT          NOT NULL PRIMARY KEY,
  PMActionTypeName VARCHAR(100) NOT NULL
);

-- Enums.PMSection
CREATE TABLE PMSection (
  PMSectionID   INT          NOT NULL PRIMARY KEY,
  PMSectionName VARCHAR(100) NOT NULL
);

-- Seed rows -----------------------------------------------------------------------------------

-- The regions the clients area maps postcode areas to, and the contacts' titles.
INSERT INTO Region (RegionID, RegionName) VALUES
(1, 'Scotland'), (2, 'North'), (3, 'Midlands'), (4, 'Wales'), (5, 'South East'), (6, 'South West'), (7, 'Northern Ireland');

INSERT INTO Title (TitleID, TitleName) VALUES (1, 'Mr'), (2, 'Mrs'), (3, 'Ms'), (4, 'Miss'), (5, 'Dr');

INSERT INTO OrderStatus (OrderStatusID, OrderStatusName) VALUES
(1, 'Request'), (2, 'Quote'), (3, 'Confirmed'), (4, 'Installed'), (5, 'Cancelled'), (6, 'Open');

INSERT INTO SaleType (SaleTypeID, SaleTypeName) VALUES
(1, 'New'), (2, 'Ex-Demonstration'), (3, 'Used');

INSERT INTO JobType (JobTypeID, JobTypeName) VALUES
(1, 'Installation'), (2, 'Demonstration'), (3, 'Full PM Service'), (4, 'Interim PM Service'), (5, 'Service');

INSERT INTO JobStatus (JobStatusID, JobStatusName) VALUES
(1, 'Unassigned'), (2, 'Assigned'), (3, 'In Progress'), (4, 'Complete'), (5, 'Closed');

INSERT INTO IssueStatus (IssueStatusID, IssueStatusName) VALUES
(1, 'Open'), (2, 'Scheduled'), (3, 'In Progress'), (4, 'Complete');

INSERT INTO ActionPriority (ActionPriorityID, ActionPriorityName) VALUES
(1, 'Very High'), (2, 'High'), (3, 'Medium'), (4, 'Low'), (5, 'Very Low');

INSERT INTO PMActionType (PMActionTypeID, PMActionTypeName) VALUES
(1, 'None'), (2, 'Immediate action / replacement required'), (3, 'Action / replace next service');

INSERT INTO PMSection (PMSectionID, PMSectionName) VALUES
(1, 'Hydraulics / Lube / Coolant'), (2, 'Pneumatics'), (3, 'Electrics'), (4, 'General'),
(5, 'Spindles / Headstock'), (6, 'Turret / Table / ATC / Mag'), (7, 'Axes'), (8, 'Tailstock'),
(9, 'Options (specify)');

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- Lookups

CREATE PROCEDURE usp_GetOrderStatus()
BEGIN
  SELECT s.OrderStatusID AS ORDERSTATUSID, s.OrderStatusName AS ORDERSTATUSNAME
  FROM OrderStatus s
  ORDER BY s.OrderStatusID;
END$$

-- Every sale type; the sales order is echoed so the combo's rows carry it.
CREATE PROCEDURE usp_GetSaleType_BySalesOrder(IN SalesOrderID INT)
BEGIN
  SELECT SalesOrderID AS SALESORDERID, t.SaleTypeID AS SALETYPEID, t.SaleTypeName AS SALETYPENAME
  FROM SaleType t
  ORDER BY t.SaleTypeID;
END$$

CREATE PROCEDURE usp_GetJobType()
BEGIN
  SELECT t.JobTypeID AS JOBTYPEID, t.JobTypeName AS JOBTYPENAME
  FROM JobType t
  ORDER BY t.JobTypeID;
END$$

CREATE PROCEDURE usp_GetJobStatus()
BEGIN
  SELECT s.JobStatusID AS JOBSTATUSID, s.JobStatusName AS JOBSTATUSNAME
  FROM JobStatus s
  ORDER BY s.JobStatusID;
END$$

CREATE PROCEDURE usp_GetIssueStatus()
BEGIN
  SELECT s.IssueStatusID AS ISSUESTATUSID, s.IssueStatusName AS ISSUESTATUSNAME
  FROM IssueStatus s
  ORDER BY s.IssueStatusID;
END$$

CREATE PROCEDURE usp_GetActionPriority()
BEGIN
  SELECT p.ActionPriorityID AS ACTIONPRIORITYID, p.ActionPriorityName AS ACTIONPRIORITYNAME
  FROM ActionPriority p
  ORDER BY p.ActionPriorityID;
END$$

CREATE PROCEDURE usp_GetPMActionType()
BEGIN
  SELECT t.PMActionTypeID AS PMACTIONTYPEID, t.PMActionTypeName AS PMACTIONTYPENAME
  FROM PMActionType t
  ORDER BY t.PMActionTypeID;
END$$

CREATE PROCEDURE usp_GetPMSection()
BEGIN
  SELECT s.PMSectionID AS PMSECTIONID, s.PMSectionName AS PMSECTIONNAME
  FROM PMSection s
  ORDER BY s.PMSectionID;
END$$

-- Regions. IsActive True = active regions only.

CREATE PROCEDURE usp_GetRegion(IN IsActive BOOLEAN)
BEGIN
  SELECT r.RegionID AS REGIONID, r.RegionName AS REGIONNAME, r.IsActive AS ISACTIVE
  FROM Region r
  WHERE NOT IFNULL(IsActive, FALSE) OR r.IsActive
  ORDER BY r.RegionName;
END$$

CREATE PROCEDURE usp_SaveRegion(IN IsActive BOOLEAN, INOUT RegionID INT, IN RegionName VARCHAR(100))
BEGIN
  IF NULLIF(TRIM(RegionName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Region name.';
  END IF;
  IF RegionID IS NULL THEN
    INSERT INTO Region (RegionName, IsActive) VALUES (TRIM(RegionName), IFNULL(IsActive, TRUE));
    SET RegionID = LAST_INSERT_ID();
  ELSE
    UPDATE Region r SET r.RegionName = TRIM(RegionName), r.IsActive = IFNULL(IsActive, TRUE) WHERE r.RegionID = RegionID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteRegion(IN RegionID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM DBUser u WHERE u.RegionID = RegionID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This region is in use and cannot be deleted. Please make it inactive instead.';
  END IF;
  DELETE FROM Region WHERE Region.RegionID = RegionID;
END$$

-- Titles. IsActive True = active titles only.

CREATE PROCEDURE usp_GetTitle(IN IsActive BOOLEAN)
BEGIN
  SELECT t.TitleID AS TITLEID, t.TitleName AS TITLENAME, t.IsActive AS ISACTIVE
  FROM Title t
  WHERE NOT IFNULL(IsActive, FALSE) OR t.IsActive
  ORDER BY t.TitleName;
END$$

CREATE PROCEDURE usp_SaveTitle(IN IsActive BOOLEAN, INOUT TitleID INT, IN TitleName VARCHAR(50))
BEGIN
  IF NULLIF(TRIM(TitleName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Title.';
  END IF;
  IF TitleID IS NULL THEN
    INSERT INTO Title (TitleName, IsActive) VALUES (TRIM(TitleName), IFNULL(IsActive, TRUE));
    SET TitleID = LAST_INSERT_ID();
  ELSE
    UPDATE Title t SET t.TitleName = TRIM(TitleName), t.IsActive = IFNULL(IsActive, TRUE) WHERE t.TitleID = TitleID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteTitle(IN TitleID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Contact c WHERE c.TitleID = TitleID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This title is used by contacts and cannot be deleted. Please make it inactive instead.';
  END IF;
  DELETE FROM Title WHERE Title.TitleID = TitleID;
END$$

-- Delivery options. IsActive True = active options only.

CREATE PROCEDURE usp_GetDeliveryOption(IN IsActive BOOLEAN)
BEGIN
  SELECT d.DeliveryOptionID AS DELIVERYOPTIONID, d.DeliveryOptionName AS DELIVERYOPTIONNAME,
         d.DeliveryOptionShortName AS DELIVERYOPTIONSHORTNAME, d.IsActive AS ISACTIVE
  FROM DeliveryOption d
  WHERE NOT IFNULL(IsActive, FALSE) OR d.IsActive
  ORDER BY d.DeliveryOptionName;
END$$

CREATE PROCEDURE usp_SaveDeliveryOption(INOUT DeliveryOptionID INT, IN DeliveryOptionName VARCHAR(100),
  IN DeliveryOptionShortName VARCHAR(20), IN IsActive BOOLEAN)
BEGIN
  IF NULLIF(TRIM(DeliveryOptionName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Delivery Option.';
  END IF;
  IF DeliveryOptionID IS NULL THEN
    INSERT INTO DeliveryOption (DeliveryOptionName, DeliveryOptionShortName, IsActive)
    VALUES (TRIM(DeliveryOptionName), NULLIF(TRIM(DeliveryOptionShortName), ''), IFNULL(IsActive, TRUE));
    SET DeliveryOptionID = LAST_INSERT_ID();
  ELSE
    UPDATE DeliveryOption d
    SET d.DeliveryOptionName = TRIM(DeliveryOptionName), d.DeliveryOptionShortName = NULLIF(TRIM(DeliveryOptionShortName), ''),
        d.IsActive = IFNULL(IsActive, TRUE)
    WHERE d.DeliveryOptionID = DeliveryOptionID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteDeliveryOption(IN DeliveryOptionID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Machine m WHERE m.DeliveryOptionID = DeliveryOptionID)
     OR EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.DeliveryOptionID = DeliveryOptionID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This delivery option is on sales orders and cannot be deleted. Please make it inactive instead.';
  END IF;
  DELETE FROM DeliveryOption WHERE DeliveryOption.DeliveryOptionID = DeliveryOptionID;
END$$

-- Machine control systems. IsActive True = active ones only (and the one asked for).

CREATE PROCEDURE usp_GetMachineControlSystem(IN IsActive BOOLEAN, IN MachineControlSystemID INT)
BEGIN
  SELECT c.MachineControlSystemID AS MACHINECONTROLSYSTEMID, c.MachineControlSystemName AS MACHINECONTROLSYSTEMNAME,
         c.IsActive AS ISACTIVE
  FROM MachineControlSystem c
  WHERE (NOT IFNULL(IsActive, FALSE) OR c.IsActive OR c.MachineControlSystemID = MachineControlSystemID)
    AND (MachineControlSystemID IS NULL OR c.MachineControlSystemID = MachineControlSystemID)
  ORDER BY c.MachineControlSystemName;
END$$

CREATE PROCEDURE usp_SaveMachineControlSystem(IN IsActive BOOLEAN, INOUT MachineControlSystemID INT,
  IN MachineControlSystemName VARCHAR(100))
BEGIN
  IF NULLIF(TRIM(MachineControlSystemName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Control System name.';
  END IF;
  IF MachineControlSystemID IS NULL THEN
    INSERT INTO MachineControlSystem (MachineControlSystemName, IsActive)
    VALUES (TRIM(MachineControlSystemName), IFNULL(IsActive, TRUE));
    SET MachineControlSystemID = LAST_INSERT_ID();
  ELSE
    UPDATE MachineControlSystem c
    SET c.MachineControlSystemName = TRIM(MachineControlSystemName), c.IsActive = IFNULL(IsActive, TRUE)
    WHERE c.MachineControlSystemID = MachineControlSystemID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteMachineControlSystem(IN MachineControlSystemID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Machine m WHERE m.MachineControlSystemID = MachineControlSystemID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This control system is used by machines and cannot be deleted. Please merge it into another or make it inactive instead.';
  END IF;
  DELETE FROM MachineControlSystem WHERE MachineControlSystem.MachineControlSystemID = MachineControlSystemID;
END$$

-- Moves the machines of the old control system onto the new one and deletes the old one; the
-- new one's ID comes back in MachineControlSystemID.
CREATE PROCEDURE usp_ProcessMachineControlSystem_MergeDuplicate(INOUT MachineControlSystemID INT, IN NewMachineControlSystemID INT)
BEGIN
  IF NewMachineControlSystemID IS NULL
     OR NOT EXISTS (SELECT 1 FROM MachineControlSystem c WHERE c.MachineControlSystemID = NewMachineControlSystemID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose the Control System that replaces this one.';
  END IF;
  IF NewMachineControlSystemID = MachineControlSystemID THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A Control System cannot be merged into itself.';
  END IF;
  UPDATE Machine m SET m.MachineControlSystemID = NewMachineControlSystemID WHERE m.MachineControlSystemID = MachineControlSystemID;
  DELETE FROM MachineControlSystem WHERE MachineControlSystem.MachineControlSystemID = MachineControlSystemID;
  SET MachineControlSystemID = NewMachineControlSystemID;
END$$

-- Machine ranges. IsActive True = active ranges only (and the one asked for).

CREATE PROCEDURE usp_GetMachineRange(IN IsActive BOOLEAN, IN MachineRangeID INT)
BEGIN
  SELECT r.MachineRangeID AS MACHINERANGEID, r.MachineRangeName AS MACHINERANGENAME, r.IsActive AS ISACTIVE
  FROM MachineRange r
  WHERE (NOT IFNULL(IsActive, FALSE) OR r.IsActive OR r.MachineRangeID = MachineRangeID)
    AND (MachineRangeID IS NULL OR r.MachineRangeID = MachineRangeID)
  ORDER BY r.MachineRangeName;
END$$

CREATE PROCEDURE usp_SaveMachineRange(IN IsActive BOOLEAN, INOUT MachineRangeID INT, IN MachineRangeName VARCHAR(100))
BEGIN
  IF NULLIF(TRIM(MachineRangeName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Machine Range name.';
  END IF;
  IF MachineRangeID IS NULL THEN
    INSERT INTO MachineRange (MachineRangeName, IsActive) VALUES (TRIM(MachineRangeName), IFNULL(IsActive, TRUE));
    SET MachineRangeID = LAST_INSERT_ID();
  ELSE
    UPDATE MachineRange r SET r.MachineRangeName = TRIM(MachineRangeName), r.IsActive = IFNULL(IsActive, TRUE)
    WHERE r.MachineRangeID = MachineRangeID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteMachineRange(IN MachineRangeID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM MachineModel mm WHERE mm.MachineRangeID = MachineRangeID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This machine range has machine models and cannot be deleted. Please merge it into another or make it inactive instead.';
  END IF;
  DELETE FROM MachineRange WHERE MachineRange.MachineRangeID = MachineRangeID;
END$$

-- Moves the models of the old range onto the new one and deletes the old one.
CREATE PROCEDURE usp_ProcessMachineRange_MergeDuplicate(INOUT MachineRangeID INT, IN NewMachineRangeID INT)
BEGIN
  IF NewMachineRangeID IS NULL OR NOT EXISTS (SELECT 1 FROM MachineRange r WHERE r.MachineRangeID = NewMachineRangeID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose the Machine Range that replaces this one.';
  END IF;
  IF NewMachineRangeID = MachineRangeID THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A Machine Range cannot be merged into itself.';
  END IF;
  UPDATE MachineModel mm SET mm.MachineRangeID = NewMachineRangeID WHERE mm.MachineRangeID = MachineRangeID;
  DELETE FROM MachineRange WHERE MachineRange.MachineRangeID = MachineRangeID;
  SET MachineRangeID = NewMachineRangeID;
END$$

-- Machine models. Filters: text in the model number or range name; IsActive True = active models
-- only (and the one asked for); the model; the range.

CREATE PROCEDURE usp_GetMachineModel(IN DBSearchText VARCHAR(100), IN IsActive BOOLEAN, IN MachineModelID INT,
  IN MachineRangeID INT)
BEGIN
  SELECT mm.MachineModelID AS MACHINEMODELID, mm.MachineModelNumber AS MACHINEMODELNUMBER,
         mm.MachineRangeID AS MACHINERANGEID, r.MachineRangeName AS MACHINERANGENAME, mm.IsActive AS ISACTIVE
  FROM MachineModel mm
  LEFT JOIN MachineRange r ON r.MachineRangeID = mm.MachineRangeID
  WHERE (NOT IFNULL(IsActive, FALSE) OR mm.IsActive OR mm.MachineModelID = MachineModelID)
    AND (MachineModelID IS NULL OR mm.MachineModelID = MachineModelID)
    AND (MachineRangeID IS NULL OR mm.MachineRangeID = MachineRangeID)
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', mm.MachineModelNumber, r.MachineRangeName) LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY r.MachineRangeName, mm.MachineModelNumber;
END$$

CREATE PROCEDURE usp_SaveMachineModel(IN IsActive BOOLEAN, INOUT MachineModelID INT, IN MachineModelNumber VARCHAR(100),
  IN MachineRangeID INT)
BEGIN
  IF NULLIF(TRIM(MachineModelNumber), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Model Number.';
  END IF;
  IF MachineRangeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose a Machine Range.';
  END IF;
  IF MachineModelID IS NULL THEN
    INSERT INTO MachineModel (MachineModelNumber, MachineRangeID, IsActive)
    VALUES (TRIM(MachineModelNumber), MachineRangeID, IFNULL(IsActive, TRUE));
    SET MachineModelID = LAST_INSERT_ID();
  ELSE
    UPDATE MachineModel mm
    SET mm.MachineModelNumber = TRIM(MachineModelNumber), mm.MachineRangeID = MachineRangeID, mm.IsActive = IFNULL(IsActive, TRUE)
    WHERE mm.MachineModelID = MachineModelID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteMachineModel(IN MachineModelID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM Machine m WHERE m.MachineModelID = MachineModelID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This machine model is used by machines and cannot be deleted. Please merge it into another or make it inactive instead.';
  END IF;
  DELETE FROM MachineModel WHERE MachineModel.MachineModelID = MachineModelID;
END$$

-- Moves the machines of the old model onto the new one (of the same range) and deletes the old one.
CREATE PROCEDURE usp_ProcessMachineModel_MergeDuplicate(INOUT MachineModelID INT, IN NewMachineModelID INT)
BEGIN
  IF NewMachineModelID IS NULL OR NOT EXISTS (SELECT 1 FROM MachineModel mm WHERE mm.MachineModelID = NewMachineModelID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose the Machine Model that replaces this one.';
  END IF;
  IF NewMachineModelID = MachineModelID THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A Machine Model cannot be merged into itself.';
  END IF;
  UPDATE Machine m SET m.MachineModelID = NewMachineModelID WHERE m.MachineModelID = MachineModelID;
  DELETE FROM MachineModel WHERE MachineModel.MachineModelID = MachineModelID;
  SET MachineModelID = NewMachineModelID;
END$$

DELIMITER ;

