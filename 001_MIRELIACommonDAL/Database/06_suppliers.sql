-- MIRELIA database, suppliers area: suppliers with their addresses, the supplier contact log,
-- and the open contact-log actions of clients and suppliers ("Internal Tasks") with their filter.
-- A supplier's contacts and contact logs are rows of the clients area's Contact and ContactLog
-- tables with SupplierID set instead of ClientID.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Supplier (
  SupplierID              INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SupplierName            VARCHAR(100) NOT NULL,
  SupplierNotes           TEXT         NULL,
  SupplierReferenceNumber VARCHAR(8)   NULL,
  TelephoneNumber         VARCHAR(50)  NULL,
  VATNumber               VARCHAR(50)  NULL,
  MainAddressID           INT          NULL,
  InvoiceAddressID        INT          NULL,
  -- The machine maker the business sells for: Supplier_List's IsPelvavel filter finds it.
  IsPelvavel              BOOLEAN      NOT NULL DEFAULT FALSE
);

-- Enums.ActionFilter: how far ahead the Internal Tasks list looks.
CREATE TABLE ActionFilter (
  ActionFilterID   INT         NOT NULL PRIMARY KEY,
  ActionFilterName VARCHAR(50) NOT NULL
);



-- Seed rows -----------------------------------------------------------------------------------

INSERT INTO ActionFilter (ActionFilterID, ActionFilterName) VALUES
(1, 'Due Today'), (2, 'Due in 7 Days'), (3, 'Due in 30 Days'), (4, 'All');

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

CREATE PROCEDURE usp_GetSupplier(IN SupplierID INT)
BEGIN
  SELECT s.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME, s.SupplierNotes AS SUPPLIERNOTES,
         s.SupplierReferenceNumber AS SUPPLIERREFERENCENUMBER, s.TelephoneNumber AS TELEPHONENUMBER,
         s.VATNumber AS VATNUMBER,
         s.MainAddressID AS MAINADDRESSID, ma.Address1 AS MAINADDRESS1, ma.Address2 AS MAINADDRESS2,
         ma.Address3 AS MAINADDRESS3, ma.Town AS MAINTOWN, ma.County AS MAINCOUNTY, ma.Postcode AS MAINPOSTCODE,
         mr.RegionName AS MAINREGIONNAME,
         s.InvoiceAddressID AS INVOICEADDRESSID, ia.Address1 AS INVOICEADDRESS1, ia.Address2 AS INVOICEADDRESS2,
         ia.Address3 AS INVOICEADDRESS3, ia.Town AS INVOICETOWN, ia.County AS INVOICECOUNTY,
         ia.Postcode AS INVOICEPOSTCODE, ir.RegionName AS INVOICEREGIONNAME,
         fn_Int((SELECT COUNT(*) FROM Contact c WHERE c.SupplierID = s.SupplierID)) AS CONTACTCOUNT,
         fn_Int((SELECT COUNT(*) FROM ContactLog l WHERE l.SupplierID = s.SupplierID)) AS CONTACTLOGCOUNT
  FROM Supplier s
  LEFT JOIN Address ma ON ma.AddressID = s.MainAddressID
  LEFT JOIN Region mr ON mr.RegionID = fn_PostcodeRegionID(ma.Postcode)
  LEFT JOIN Address ia ON ia.AddressID = s.InvoiceAddressID
  LEFT JOIN Region ir ON ir.RegionID = fn_PostcodeRegionID(ia.Postcode)
  WHERE s.SupplierID = SupplierID;
END$$

CREATE PROCEDURE usp_SaveSupplier(IN InvoiceAddressID INT, IN MainAddressID INT, INOUT SupplierID INT,
  IN SupplierName VARCHAR(100), IN SupplierNotes TEXT, IN TelephoneNumber VARCHAR(50), IN VATNumber VARCHAR(50))
BEGIN
  IF NULLIF(TRIM(SupplierName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Supplier Name.';
  END IF;
  IF SupplierID IS NULL THEN
    INSERT INTO Supplier (SupplierName, SupplierNotes, TelephoneNumber, VATNumber, MainAddressID, InvoiceAddressID)
    VALUES (TRIM(SupplierName), SupplierNotes, TelephoneNumber, VATNumber, MainAddressID, InvoiceAddressID);
    SET SupplierID = LAST_INSERT_ID();
  ELSE
    UPDATE Supplier s
    SET s.SupplierName = TRIM(SupplierName), s.SupplierNotes = SupplierNotes, s.TelephoneNumber = TelephoneNumber,
        s.VATNumber = VATNumber, s.MainAddressID = MainAddressID, s.InvoiceAddressID = InvoiceAddressID
    WHERE s.SupplierID = SupplierID;
  END IF;
END$$

-- A supplier goes with its contact log, its contacts and its two addresses.
CREATE PROCEDURE usp_DeleteSupplier(IN SupplierID INT)
BEGIN
  DECLARE mainID, invoiceID INT;
  SELECT s.MainAddressID, s.InvoiceAddressID INTO mainID, invoiceID FROM Supplier s WHERE s.SupplierID = SupplierID;
  DELETE FROM ContactLog WHERE ContactLog.SupplierID = SupplierID;
  DELETE FROM Contact WHERE Contact.SupplierID = SupplierID;
  DELETE FROM Supplier WHERE Supplier.SupplierID = SupplierID;
  DELETE FROM Address WHERE Address.AddressID IN (mainID, invoiceID);
END$$

-- Filters: text in the name; region of the main address; IsPelvavel True = the maker only.
CREATE PROCEDURE usp_GetSupplier_List(IN DBSearchText VARCHAR(100), IN MainRegionID INT, IN IsPelvavel BOOLEAN)
BEGIN
  SELECT s.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME, fn_PostcodeRegionID(a.Postcode) AS MAINREGIONID,
         s.IsPelvavel AS ISMAZAK
  FROM Supplier s
  LEFT JOIN Address a ON a.AddressID = s.MainAddressID
  WHERE (NULLIF(DBSearchText, '') IS NULL OR s.SupplierName LIKE CONCAT('%', DBSearchText, '%'))
    AND (MainRegionID IS NULL OR fn_PostcodeRegionID(a.Postcode) = MainRegionID)
    AND (NOT IFNULL(IsPelvavel, FALSE) OR s.IsPelvavel)
  ORDER BY s.SupplierName;
END$$

CREATE PROCEDURE usp_GetSupplier_Search(IN DBSearchText VARCHAR(100), IN SupplierID INT)
BEGIN
  SELECT s.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME
  FROM Supplier s
  WHERE (SupplierID IS NULL OR s.SupplierID = SupplierID)
    AND (NULLIF(DBSearchText, '') IS NULL OR s.SupplierName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY s.SupplierName;
END$$

CREATE PROCEDURE usp_GetSupplier_SimpleList()
BEGIN
  SELECT s.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME
  FROM Supplier s
  ORDER BY s.SupplierName;
END$$

CREATE PROCEDURE usp_SaveContactLog_Supplier(IN ActionByUID INT, IN ActionDate DATE, IN ActionPriorityID INT,
  IN CompletedByUID INT, IN CompletedDateTime DATETIME, IN ContactID INT, INOUT ContactLogID INT, IN Notes TEXT,
  IN Subject VARCHAR(255), IN SupplierID INT)
BEGIN
  IF SupplierID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose a Supplier.';
  END IF;
  IF NULLIF(TRIM(Subject), '') IS NULL OR NULLIF(TRIM(Notes), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Subject and Notes.';
  END IF;
  IF ContactLogID IS NULL THEN
    INSERT INTO ContactLog (SupplierID, ContactID, Subject, Notes, ActionDate, ActionByUID, ActionPriorityID,
                            CompletedDateTime, CompletedByUID, AddedByUID)
    VALUES (SupplierID, ContactID, TRIM(Subject), Notes, ActionDate, ActionByUID, ActionPriorityID,
            CompletedDateTime, CompletedByUID, fn_SessionDBUserID());
    SET ContactLogID = LAST_INSERT_ID();
  ELSE
    UPDATE ContactLog l
    SET l.SupplierID = SupplierID, l.ContactID = ContactID, l.Subject = TRIM(Subject), l.Notes = Notes,
        l.ActionDate = ActionDate, l.ActionByUID = ActionByUID, l.ActionPriorityID = ActionPriorityID,
        l.CompletedDateTime = CompletedDateTime, l.CompletedByUID = CompletedByUID
    WHERE l.ContactLogID = ContactLogID;
  END IF;
END$$

CREATE PROCEDURE usp_GetActionFilter()
BEGIN
  SELECT f.ActionFilterID AS ACTIONFILTERID, f.ActionFilterName AS ACTIONFILTERNAME
  FROM ActionFilter f
  ORDER BY f.ActionFilterID;
END$$

-- Open actions (an action date, not completed) of clients and suppliers, due within the filter's
-- reach (Enums.ActionFilter: 1 today or overdue, 2 within 7 days, 3 within 30 days, 4 all).
-- Traffic light (Enums.TrafficLight) as the contact log's: overdue Red, due today Amber, otherwise White.
CREATE PROCEDURE usp_GetContactLog_ActionList(IN ActionFilterID INT)
BEGIN
  SELECT l.ContactLogID AS CONTACTLOGID, l.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         l.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME,
         IFNULL(c.ClientName, s.SupplierName) AS COMPANYNAME,
         NULLIF(CONCAT_WS(' ', NULLIF(ct.FirstName, ''), NULLIF(ct.LastName, '')), '') AS CONTACTNAME, l.Subject AS SUBJECT,
         l.ActionDate AS ACTIONDATE, ab.UserInitials AS ACTIONBYUSERINITIALS, p.ActionPriorityName AS ACTIONPRIORITYNAME,
         CASE WHEN l.ActionDate < CURDATE() THEN 3 WHEN l.ActionDate = CURDATE() THEN 2 ELSE 6 END AS TRAFFICLIGHTID
  FROM ContactLog l
  LEFT JOIN Client c ON c.ClientID = l.ClientID
  LEFT JOIN Supplier s ON s.SupplierID = l.SupplierID
  LEFT JOIN Contact ct ON ct.ContactID = l.ContactID
  LEFT JOIN DBUser ab ON ab.DBUserID = l.ActionByUID
  LEFT JOIN ActionPriority p ON p.ActionPriorityID = l.ActionPriorityID
  WHERE l.ActionDate IS NOT NULL AND l.CompletedDateTime IS NULL
    AND (IFNULL(ActionFilterID, 4) = 4
         OR l.ActionDate <= CURDATE() + INTERVAL CASE ActionFilterID WHEN 1 THEN 0 WHEN 2 THEN 7 ELSE 30 END DAY)
  ORDER BY l.ActionDate, l.ActionPriorityID, l.ContactLogID;
END$$



DELIMITER ;
