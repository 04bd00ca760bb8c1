-- MIRELIA database, machines area: the machine a sales order sells (its model, control system,
-- supplier, prices, warranty and installation), the machine lists and selectors, the engineers a
-- machine can default to, and the transfer of a machine and its service history to another client.
-- A machine belongs to its sales order (08_sales.sql) and through it to the order's client.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Machine (
  MachineID              INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SalesOrderID           INT           NULL,
  MachineModelID         INT           NULL REFERENCES MachineModel (MachineModelID),
  MachineControlSystemID INT           NULL REFERENCES MachineControlSystem (MachineControlSystemID),
  SaleTypeID             INT           NULL REFERENCES SaleType (SaleTypeID),
  SupplierID             INT           NULL REFERENCES Supplier (SupplierID),
  DeliveryOptionID       INT           NULL REFERENCES DeliveryOption (DeliveryOptionID),
  DefaultEngineerUID     INT           NULL REFERENCES DBUser (DBUserID),
  SerialNo               VARCHAR(50)   NULL,
  SpecificationDetails   TEXT          NULL,
  MazakPO                VARCHAR(50)   NULL,
  MachineCustomerPrice   DECIMAL(19,4) NULL,
  MachineSupplierPrice   DECIMAL(19,4) NULL,
  MachineDiscountPercent DECIMAL(9,2)  NULL,
  InstallationPack       VARCHAR(255)  NULL,
  InstallationPackSentDate DATE        NULL,
  InstallationDate       DATE          NULL,
  WarrantyPeriod         INT           NULL,
  WarrantyStartDate      DATE          NULL,
  WarrantyEndDate        DATE          NULL,
  -- The control's details, as the service engineers record them.
  Ladder                 VARCHAR(100)  NULL,
  MainASoftware          VARCHAR(100)  NULL,
  MainBSoftware          VARCHAR(100)  NULL,
  NCControlUnit          VARCHAR(100)  NULL,
  NCModel                VARCHAR(100)  NULL,
  NCSerialNo             VARCHAR(100)  NULL,
  OEMNo                  VARCHAR(100)  NULL,
  COANo                  VARCHAR(100)  NULL,
  -- A transfer leaves the old record (HasBeenTransferred) and makes a new one for the new owner
  -- that points back at it.
  PreviousMachineID      INT           NULL,
  TransferDate           DATETIME      NULL,
  HasBeenTransferred     BOOLEAN       NOT NULL DEFAULT FALSE
);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- "Model (Serial No)", the name a machine is shown by in lists and combo boxes.
CREATE FUNCTION fn_MachineFullName(MachineModelNumber VARCHAR(100), SerialNo VARCHAR(50)) RETURNS VARCHAR(200) DETERMINISTIC
RETURN CONCAT(IFNULL(MachineModelNumber, 'No model'), IF(NULLIF(SerialNo, '') IS NULL, '', CONCAT(' (', SerialNo, ')')))$$

CREATE PROCEDURE usp_GetMachine(IN MachineID INT)
BEGIN
  SELECT m.MachineID AS MACHINEID, m.SalesOrderID AS SALESORDERID, s.OrderNo AS ORDERNO, s.CustomerOrderNo AS CUSTOMERORDERNO,
         s.OrderStatusID AS ORDERSTATUSID, s.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         m.MachineModelID AS MACHINEMODELID, mm.MachineModelNumber AS MACHINEMODELNUMBER, mm.MachineModelNumber AS MACHINEMODELNAME,
         mm.MachineRangeID AS MACHINERANGEID, r.MachineRangeName AS MACHINERANGENAME,
         m.MachineControlSystemID AS MACHINECONTROLSYSTEMID, cs.MachineControlSystemName AS MACHINECONTROLSYSTEMNAME,
         m.SaleTypeID AS SALETYPEID, st.SaleTypeName AS SALETYPENAME, m.SupplierID AS SUPPLIERID, su.SupplierName AS SUPPLIERNAME,
         m.DeliveryOptionID AS DELIVERYOPTIONID, m.DefaultEngineerUID AS DEFAULTENGINEERUID, m.SerialNo AS SERIALNO,
         m.SpecificationDetails AS SPECIFICATIONDETAILS, m.MazakPO AS MAZAKPO, m.MachineCustomerPrice AS MACHINECUSTOMERPRICE,
         m.MachineSupplierPrice AS MACHINESUPPLIERPRICE, m.MachineDiscountPercent AS MACHINEDISCOUNTPERCENT,
         m.InstallationPack AS INSTALLATIONPACK, m.InstallationPackSentDate AS INSTALLATIONPACKSENTDATE,
         m.InstallationDate AS INSTALLATIONDATE, m.WarrantyPeriod AS WARRANTYPERIOD, m.WarrantyStartDate AS WARRANTYSTARTDATE,
         m.WarrantyEndDate AS WARRANTYENDDATE, m.Ladder AS LADDER, m.MainASoftware AS MAINASOFTWARE, m.MainBSoftware AS MAINBSOFTWARE,
         m.NCControlUnit AS NCCONTROLUNIT, m.NCModel AS NCMODEL, m.NCSerialNo AS NCSERIALNO, m.OEMNo AS OEMNO, m.COANo AS COANO,
         m.HasBeenTransferred AS HASBEENTRANSFERRED, m.TransferDate AS TRANSFERDATE, pc.ClientName AS PREVIOUSOWNERCLIENTNAME,
         fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME,
         CONCAT(fn_MachineFullName(mm.MachineModelNumber, m.SerialNo), ' - Order ', IFNULL(s.OrderNo, '')) AS MACHINEFULLNAMEANDORDERNO
  FROM Machine m
  LEFT JOIN SalesOrder s ON s.SalesOrderID = m.SalesOrderID
  LEFT JOIN Client c ON c.ClientID = s.ClientID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN MachineRange r ON r.MachineRangeID = mm.MachineRangeID
  LEFT JOIN MachineControlSystem cs ON cs.MachineControlSystemID = m.MachineControlSystemID
  LEFT JOIN SaleType st ON st.SaleTypeID = m.SaleTypeID
  LEFT JOIN Supplier su ON su.SupplierID = m.SupplierID
  LEFT JOIN Machine pm ON pm.MachineID = m.PreviousMachineID
  LEFT JOIN SalesOrder ps ON ps.SalesOrderID = pm.SalesOrderID
  LEFT JOIN Client pc ON pc.ClientID = ps.ClientID
  WHERE m.MachineID = MachineID;
END$$

-- Creates the machine of a sales order (MachineID NULL) or updates it. A machine order has one
-- machine: saving a second one for the order updates the first.
CREATE PROCEDURE usp_SaveMachine(IN DefaultEngineerUID INT, IN DeliveryOptionID INT, IN InstallationPack VARCHAR(255),
  IN InstallationPackSentDate DATE, IN MachineControlSystemID INT, IN MachineCustomerPrice DECIMAL(19,4),
  IN MachineDiscountPercent DECIMAL(9,2), INOUT MachineID INT, IN MachineModelID INT, IN MachineSupplierPrice DECIMAL(19,4),
  IN MazakPO VARCHAR(50), IN SalesOrderID INT, IN SaleTypeID INT, IN SerialNo VARCHAR(50), IN SpecificationDetails TEXT,
  IN SupplierID INT, IN WarrantyEndDate DATE, IN WarrantyPeriod INT, IN WarrantyStartDate DATE)
BEGIN
  IF SalesOrderID IS NULL OR NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A machine must belong to a sales order.';
  END IF;
  IF SaleTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Sale Type.';
  END IF;
  IF SupplierID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Supplier.';
  END IF;
  IF MachineID IS NULL THEN
    SET MachineID = (SELECT m.MachineID FROM Machine m WHERE m.SalesOrderID = SalesOrderID ORDER BY m.MachineID LIMIT 1);
  END IF;
  IF MachineID IS NULL THEN
    INSERT INTO Machine (SalesOrderID, MachineModelID, MachineControlSystemID, SaleTypeID, SupplierID, DeliveryOptionID,
      DefaultEngineerUID, SerialNo, SpecificationDetails, MazakPO, MachineCustomerPrice, MachineSupplierPrice,
      MachineDiscountPercent, InstallationPack, InstallationPackSentDate, WarrantyPeriod, WarrantyStartDate, WarrantyEndDate)
    VALUES (SalesOrderID, MachineModelID, MachineControlSystemID, SaleTypeID, SupplierID, DeliveryOptionID,
      DefaultEngineerUID, NULLIF(TRIM(SerialNo), ''), SpecificationDetails, NULLIF(TRIM(MazakPO), ''), MachineCustomerPrice,
      MachineSupplierPrice, MachineDiscountPercent, InstallationPack, InstallationPackSentDate, WarrantyPeriod,
      WarrantyStartDate, WarrantyEndDate);
    SET MachineID = LAST_INSERT_ID();
  ELSE
    UPDATE Machine m
    SET m.SalesOrderID = SalesOrderID, m.MachineModelID = MachineModelID, m.MachineControlSystemID = MachineControlSystemID,
        m.SaleTypeID = SaleTypeID, m.SupplierID = SupplierID, m.DeliveryOptionID = DeliveryOptionID,
        m.DefaultEngineerUID = DefaultEngineerUID, m.SerialNo = NULLIF(TRIM(SerialNo), ''),
        m.SpecificationDetails = SpecificationDetails, m.MazakPO = NULLIF(TRIM(MazakPO), ''),
        m.MachineCustomerPrice = MachineCustomerPrice, m.MachineSupplierPrice = MachineSupplierPrice,
        m.MachineDiscountPercent = MachineDiscountPercent, m.InstallationPack = InstallationPack,
        m.InstallationPackSentDate = InstallationPackSentDate, m.WarrantyPeriod = WarrantyPeriod,
        m.WarrantyStartDate = WarrantyStartDate, m.WarrantyEndDate = WarrantyEndDate
    WHERE m.MachineID = MachineID;
  END IF;
END$$

-- Machines still with their owner (a transferred machine shows under its new owner). Filters: text
-- in model, serial no, specification, order numbers or client; client; IsConfirmedOrder True =
-- confirmed or installed orders only; order no (part of it).
CREATE PROCEDURE usp_GetMachine_List(IN DBSearchText VARCHAR(100), IN ClientID INT, IN IsConfirmedOrder BOOLEAN, IN OrderNo VARCHAR(50))
BEGIN
  SELECT m.MachineID AS MACHINEID, s.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, s.OrderNo AS ORDERNO,
         s.CustomerOrderNo AS CUSTOMERORDERNO, fn_Bit(s.OrderStatusID IN (3, 4)) AS ISCONFIRMEDORDER,
         fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME, mm.MachineModelNumber AS MACHINEMODELNAME,
         m.SerialNo AS SERIALNO, cs.MachineControlSystemName AS MACHINECONTROLSYSTEMNAME, st.SaleTypeName AS SALETYPENAME,
         su.SupplierName AS SUPPLIERNAME, m.SpecificationDetails AS SPECIFICATIONDETAILS, m.InstallationDate AS INSTALLATIONDATE,
         m.InstallationPack AS INSTALLATIONPACK, m.InstallationPackSentDate AS INSTALLATIONPACKSENTDATE,
         m.WarrantyStartDate AS WARRANTYSTARTDATE, m.WarrantyEndDate AS WARRANTYENDDATE
  FROM Machine m
  JOIN SalesOrder s ON s.SalesOrderID = m.SalesOrderID
  LEFT JOIN Client c ON c.ClientID = s.ClientID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN MachineControlSystem cs ON cs.MachineControlSystemID = m.MachineControlSystemID
  LEFT JOIN SaleType st ON st.SaleTypeID = m.SaleTypeID
  LEFT JOIN Supplier su ON su.SupplierID = m.SupplierID
  WHERE NOT m.HasBeenTransferred
    AND (ClientID IS NULL OR s.ClientID = ClientID)
    AND (NOT IFNULL(IsConfirmedOrder, FALSE) OR s.OrderStatusID IN (3, 4))
    AND (NULLIF(OrderNo, '') IS NULL OR s.OrderNo LIKE CONCAT('%', OrderNo, '%') OR s.CustomerOrderNo LIKE CONCAT('%', OrderNo, '%'))
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', mm.MachineModelNumber, m.SerialNo, m.SpecificationDetails, m.MazakPO, s.OrderNo, s.CustomerOrderNo, c.ClientName)
            LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY c.ClientName, mm.MachineModelNumber, m.SerialNo;
END$$

-- The machine combo boxes: a client's machines (IsConfirmedOrder True = confirmed or installed
-- orders only), those of a machine range, or one machine by its ID (transferred or not).
CREATE PROCEDURE usp_GetMachine_SimpleList(IN ClientID INT, IN IsConfirmedOrder BOOLEAN, IN MachineID INT, IN MachineRangeID INT)
BEGIN
  SELECT m.MachineID AS MACHINEID, s.ClientID AS CLIENTID, m.MachineModelID AS MACHINEMODELID, mm.MachineRangeID AS MACHINERANGEID,
         fn_Bit(s.OrderStatusID IN (3, 4)) AS ISCONFIRMEDORDER, fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME
  FROM Machine m
  JOIN SalesOrder s ON s.SalesOrderID = m.SalesOrderID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  WHERE (MachineID IS NULL OR m.MachineID = MachineID)
    AND (MachineID IS NOT NULL OR NOT m.HasBeenTransferred)
    AND (ClientID IS NULL OR s.ClientID = ClientID)
    AND (MachineRangeID IS NULL OR mm.MachineRangeID = MachineRangeID)
    AND (NOT IFNULL(IsConfirmedOrder, FALSE) OR s.OrderStatusID IN (3, 4))
  ORDER BY mm.MachineModelNumber, m.SerialNo;
END$$

-- Moves a machine to another client: a confirmed machine order for the new client holds a copy of
-- the machine that points back at the old record; the old record is marked transferred; the
-- machine's service calls and issues move to the new record. ToMachineID returns the new record.
CREATE PROCEDURE usp_ProcessMachine_Transfer(IN MachineID INT, IN ToClientID INT, INOUT ToMachineID INT)
BEGIN
  DECLARE fromClientID INT;
  DECLARE newSalesOrderID INT;
  IF ToClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select the client to transfer the machine to.';
  END IF;
  IF EXISTS (SELECT 1 FROM Machine m WHERE m.MachineID = MachineID AND m.HasBeenTransferred) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This machine has already been transferred.';
  END IF;
  SET fromClientID = (SELECT s.ClientID FROM Machine m JOIN SalesOrder s ON s.SalesOrderID = m.SalesOrderID WHERE m.MachineID = MachineID);
  IF fromClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The machine could not be found.';
  END IF;
  IF fromClientID = ToClientID THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The machine already belongs to this client.';
  END IF;

  INSERT INTO SalesOrder (ClientID, OrderTypeID, OrderStatusID, OrderDateTime, SaleByUID, ConfirmedByUID, ConfirmedDateTime,
    SpecialInstructions)
  SELECT ToClientID, 1, 3, NOW(), fn_SessionDBUserID(), fn_SessionDBUserID(), NOW(),
         CONCAT('Transferred from order ', IFNULL(s.OrderNo, ''))
  FROM Machine m JOIN SalesOrder s ON s.SalesOrderID = m.SalesOrderID WHERE m.MachineID = MachineID;
  SET newSalesOrderID = LAST_INSERT_ID();
  UPDATE SalesOrder s SET s.OrderNo = fn_OrderNo(s.SalesOrderID) WHERE s.SalesOrderID = newSalesOrderID;

  INSERT INTO Machine (SalesOrderID, MachineModelID, MachineControlSystemID, SaleTypeID, SupplierID, DeliveryOptionID,
    DefaultEngineerUID, SerialNo, SpecificationDetails, MazakPO, InstallationPack, InstallationPackSentDate, InstallationDate,
    WarrantyPeriod, WarrantyStartDate, WarrantyEndDate, Ladder, MainASoftware, MainBSoftware, NCControlUnit, NCModel, NCSerialNo,
    OEMNo, COANo, PreviousMachineID, TransferDate)
  SELECT newSalesOrderID, m.MachineModelID, m.MachineControlSystemID, m.SaleTypeID, m.SupplierID, m.DeliveryOptionID,
         m.DefaultEngineerUID, m.SerialNo, m.SpecificationDetails, m.MazakPO, m.InstallationPack, m.InstallationPackSentDate,
         m.InstallationDate, m.WarrantyPeriod, m.WarrantyStartDate, m.WarrantyEndDate, m.Ladder, m.MainASoftware, m.MainBSoftware,
         m.NCControlUnit, m.NCModel, m.NCSerialNo, m.OEMNo, m.COANo, m.MachineID, NOW()
  FROM Machine m WHERE m.MachineID = MachineID;
  SET ToMachineID = LAST_INSERT_ID();

  UPDATE Machine m SET m.HasBeenTransferred = TRUE WHERE m.MachineID = MachineID;
  UPDATE Job j SET j.MachineID = ToMachineID, j.ClientID = ToClientID WHERE j.MachineID = MachineID;
  UPDATE Issue i SET i.MachineID = ToMachineID WHERE i.MachineID = MachineID;
END$$

-- The active engineers a machine (or a service call) can be given.
CREATE PROCEDURE usp_GetEngineer()
BEGIN
  SELECT u.DBUserID AS ENGINEERUID, u.DisplayName AS ENGINEERUSERDISPLAYNAME
  FROM DBUser u
  WHERE u.IsEngineer AND u.IsActive
  ORDER BY u.DisplayName;
END$$

DELIMITER ;
