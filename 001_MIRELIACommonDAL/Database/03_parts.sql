-- MIRELIA database, parts area: order types and parts, with the procedures of the parts
-- screens and their filters and selectors (machine ranges and models are in 04_catalogues.sql).

-- Tables --------------------------------------------------------------------------------------

-- Enums.OrderType
CREATE TABLE OrderType (
  OrderTypeID   INT         NOT NULL PRIMARY KEY,
  OrderTypeName VARCHAR(50) NOT NULL,
  IsNonMachine  BOOLEAN     NOT NULL
);

CREATE TABLE Part (
  PartID      INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PartCode    VARCHAR(50)  NULL,
  PartName    VARCHAR(100) NOT NULL,
  PartDetails VARCHAR(500) NULL,
  PartRemarks VARCHAR(500) NULL,
  OrderTypeID INT          NULL REFERENCES OrderType (OrderTypeID),
  IsActive    BOOLEAN      NOT NULL DEFAULT TRUE
);

-- The part list's client and machine range filters and the part selector's machine model filter
-- find parts through the sales order lines they were sold on: Machine (07_machines.sql),
-- SalesOrder and SalesOrderLine (08_sales.sql).

-- Seed rows -----------------------------------------------------------------------------------

INSERT INTO OrderType (OrderTypeID, OrderTypeName, IsNonMachine) VALUES
(1, 'Machine', FALSE), (2, 'Ancillary Equipment', TRUE), (3, 'Spare Part', TRUE);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

CREATE PROCEDURE usp_GetOrderType(IN IsNonMachine BOOLEAN, IN OrderTypeID INT)
BEGIN
  SELECT o.OrderTypeID AS ORDERTYPEID, o.OrderTypeName AS ORDERTYPENAME, o.IsNonMachine AS ISNONMACHINE
  FROM OrderType o
  WHERE (NOT IFNULL(IsNonMachine, FALSE) OR o.IsNonMachine)
    AND (OrderTypeID IS NULL OR o.OrderTypeID = OrderTypeID)
  ORDER BY o.OrderTypeID;
END$$

CREATE PROCEDURE usp_GetPart(IN PartID INT)
BEGIN
  SELECT p.PartID AS PARTID, p.PartCode AS PARTCODE, p.PartName AS PARTNAME, p.PartDetails AS PARTDETAILS,
         p.PartRemarks AS PARTREMARKS, p.OrderTypeID AS ORDERTYPEID, o.OrderTypeName AS ORDERTYPENAME,
         p.IsActive AS ISACTIVE
  FROM Part p
  LEFT JOIN OrderType o ON o.OrderTypeID = p.OrderTypeID
  WHERE p.PartID = PartID;
END$$

CREATE PROCEDURE usp_SavePart(IN OrderTypeID INT, IN PartCode VARCHAR(50), IN PartDetails VARCHAR(500), INOUT PartID INT,
  IN PartName VARCHAR(100), IN PartRemarks VARCHAR(500), IN IsActive BOOLEAN)
BEGIN
  IF NULLIF(TRIM(PartName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Part Description.';
  END IF;
  IF PartID IS NULL THEN
    INSERT INTO Part (PartCode, PartName, PartDetails, PartRemarks, OrderTypeID, IsActive)
    VALUES (NULLIF(TRIM(PartCode), ''), TRIM(PartName), PartDetails, PartRemarks, OrderTypeID, IFNULL(IsActive, TRUE));
    SET PartID = LAST_INSERT_ID();
  ELSE
    UPDATE Part p
    SET p.PartCode = NULLIF(TRIM(PartCode), ''), p.PartName = TRIM(PartName), p.PartDetails = PartDetails,
        p.PartRemarks = PartRemarks, p.OrderTypeID = OrderTypeID, p.IsActive = IFNULL(IsActive, TRUE)
    WHERE p.PartID = PartID;
  END IF;
END$$

CREATE PROCEDURE usp_DeletePart(IN PartID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.PartID = PartID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This part is on sales orders and cannot be deleted. Please make it inactive instead.';
  END IF;
  DELETE FROM Part WHERE Part.PartID = PartID;
END$$

-- Filters: text in code, description, details or remarks; parts sold to the client or on machines
-- of the range; order type; IsActive True = active parts only.
CREATE PROCEDURE usp_GetPart_List(IN DBSearchText VARCHAR(100), IN ClientID INT, IN MachineRangeID INT, IN OrderTypeID INT,
  IN IsActive BOOLEAN)
BEGIN
  SELECT p.PartID AS PARTID, p.PartCode AS PARTCODE, p.PartName AS PARTNAME,
         LEFT(p.PartDetails, 100) AS SHORTPARTDETAILS, LEFT(p.PartRemarks, 100) AS SHORTPARTREMARKS,
         p.OrderTypeID AS ORDERTYPEID, o.OrderTypeName AS ORDERTYPENAME, p.IsActive AS ISACTIVE,
         ClientID AS CLIENTID, MachineRangeID AS MACHINERANGEID
  FROM Part p
  LEFT JOIN OrderType o ON o.OrderTypeID = p.OrderTypeID
  WHERE (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', p.PartCode, p.PartName, p.PartDetails, p.PartRemarks) LIKE CONCAT('%', DBSearchText, '%'))
    AND (OrderTypeID IS NULL OR p.OrderTypeID = OrderTypeID)
    AND (NOT IFNULL(IsActive, FALSE) OR p.IsActive)
    AND (ClientID IS NULL OR EXISTS (SELECT 1 FROM SalesOrderLine l JOIN SalesOrder s ON s.SalesOrderID = l.SalesOrderID
                                     WHERE l.PartID = p.PartID AND s.ClientID = ClientID))
    AND (MachineRangeID IS NULL OR EXISTS (SELECT 1 FROM SalesOrderLine l JOIN Machine m ON m.MachineID = l.MachineID
                                           JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
                                           WHERE l.PartID = p.PartID AND mm.MachineRangeID = MachineRangeID))
  ORDER BY p.PartName, p.PartCode;
END$$

-- The part selector: as the list, with the machine model filter, and PartID to fetch one part.
CREATE PROCEDURE usp_GetPart_Search(IN DBSearchText VARCHAR(100), IN MachineModelID INT, IN OrderTypeID INT, IN PartID INT,
  IN IsActive BOOLEAN)
BEGIN
  SELECT p.PartID AS PARTID, p.PartCode AS PARTCODE, p.PartName AS PARTNAME,
         CONCAT(p.PartName, IF(p.PartCode IS NULL, '', CONCAT(' (', p.PartCode, ')'))) AS PARTNAMEANDCODE,
         LEFT(p.PartDetails, 100) AS SHORTPARTDETAILS, LEFT(p.PartRemarks, 100) AS SHORTPARTREMARKS,
         p.OrderTypeID AS ORDERTYPEID, p.IsActive AS ISACTIVE, MachineModelID AS MACHINEMODELID
  FROM Part p
  WHERE (PartID IS NULL OR p.PartID = PartID)
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', p.PartCode, p.PartName, p.PartDetails, p.PartRemarks) LIKE CONCAT('%', DBSearchText, '%'))
    AND (OrderTypeID IS NULL OR p.OrderTypeID = OrderTypeID)
    AND (NOT IFNULL(IsActive, FALSE) OR p.IsActive)
    AND (MachineModelID IS NULL OR EXISTS (SELECT 1 FROM SalesOrderLine l JOIN Machine m ON m.MachineID = l.MachineID
                                           WHERE l.PartID = p.PartID AND m.MachineModelID = MachineModelID))
  ORDER BY p.PartName, p.PartCode;
END$$

DELIMITER ;
