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

-- provisional: owned by 04_catalogues.sql
CREATE TABLE IF NOT EXISTS Region (
  RegionID   INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RegionName VARCHAR(100) NOT NULL,
  IsActive   BOOLEAN      NOT NULL DEFAULT TRUE
);
CREATE TABLE IF NOT EXISTS ActionPriority (
  ActionPriorityID   INT         NOT NULL PRIMARY KEY,
  ActionPriorityName VARCHAR(50) NOT NULL
);
INSERT IGNORE INTO ActionPriority (ActionPriorityID, ActionPriorityName) VALUES
(1, 'Very High'), (2, 'High'), (3, 'Medium'), (4, 'Low'), (5, 'Very Low');
-- end provisional

-- provisional: owned by 05_clients.sql
CREATE TABLE IF NOT EXISTS Address (
  AddressID INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Address1  VARCHAR(100) NULL,
  Address2  VARCHAR(100) NULL,
  Address3  VARCHAR(100) NULL,
  Town      VARCHAR(100) NULL,
  County    VARCHAR(100) NULL,
  Postcode  VARCHAR(20)  NULL,
  Country   VARCHAR(100) NULL,
  RegionID  INT          NULL
);
CREATE TABLE IF NOT EXISTS Contact (
  ContactID             INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ClientID              INT          NULL,
  SupplierID            INT          NULL,
  TitleID               INT          NULL,
  FirstName             VARCHAR(50)  NULL,
  LastName              VARCHAR(50)  NULL,
  Position              VARCHAR(100) NULL,
  Department            VARCHAR(100) NULL,
  OfficePhone           VARCHAR(50)  NULL,
  MobilePhone           VARCHAR(50)  NULL,
  HomePhone             VARCHAR(50)  NULL,
  FaxNo                 VARCHAR(50)  NULL,
  EmailAddress          VARCHAR(255) NULL,
  Notes                 TEXT         NULL,
  IsActive              BOOLEAN      NOT NULL DEFAULT TRUE,
  IsInstallationContact BOOLEAN      NOT NULL DEFAULT FALSE,
  IsInvoiceContact      BOOLEAN      NOT NULL DEFAULT FALSE,
  IsKeyContact          BOOLEAN      NOT NULL DEFAULT FALSE,
  IsSalesContact        BOOLEAN      NOT NULL DEFAULT FALSE,
  IsTechnicalContact    BOOLEAN      NOT NULL DEFAULT FALSE
);
CREATE TABLE IF NOT EXISTS ContactLog (
  ContactLogID      INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ClientID          INT          NULL,
  SupplierID        INT          NULL,
  ContactID         INT          NULL,
  Subject           VARCHAR(255) NOT NULL,
  Notes             TEXT         NULL,
  ActionDate        DATE         NULL,
  ActionByUID       INT          NULL,
  ActionPriorityID  INT          NULL,
  CompletedDateTime DATETIME     NULL,
  CompletedByUID    INT          NULL,
  AddedDateTime     DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP,
  AddedByUID        INT          NULL
);
-- end provisional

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
         (SELECT COUNT(*) FROM Contact c WHERE c.SupplierID = s.SupplierID) AS CONTACTCOUNT,
         (SELECT COUNT(*) FROM ContactLog l WHERE l.SupplierID = s.SupplierID) AS CONTACTLOGCOUNT
  FROM Supplier s
  LEFT JOIN Address ma ON ma.AddressID = s.MainAddressID
  LEFT JOIN Region mr ON mr.RegionID = ma.RegionID
  LEFT JOIN Address ia ON ia.AddressID = s.InvoiceAddressID
  LEFT JOIN Region ir ON ir.RegionID = ia.RegionID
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
  SELECT s.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME, a.RegionID AS MAINREGIONID,
         s.IsPelvavel AS ISMAZAK
  FROM Supplier s
  LEFT JOIN Address a ON a.AddressID = s.MainAddressID
  WHERE (NULLIF(DBSearchText, '') IS NULL OR s.SupplierName LIKE CONCAT('%', DBSearchText, '%'))
    AND (MainRegionID IS NULL OR a.RegionID = MainRegionID)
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
  IF NULLIF(TRIM(Subject), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Subject.';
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
-- Traffic light (Enums.TrafficLight): red overdue, amber due today, green later.
CREATE PROCEDURE usp_GetContactLog_ActionList(IN ActionFilterID INT)
BEGIN
  SELECT l.ContactLogID AS CONTACTLOGID, l.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         l.SupplierID AS SUPPLIERID, s.SupplierName AS SUPPLIERNAME,
         IFNULL(c.ClientName, s.SupplierName) AS COMPANYNAME,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS CONTACTNAME, l.Subject AS SUBJECT,
         l.ActionDate AS ACTIONDATE, ab.UserInitials AS ACTIONBYUSERINITIALS, p.ActionPriorityName AS ACTIONPRIORITYNAME,
         CASE WHEN l.ActionDate < CURDATE() THEN 3 WHEN l.ActionDate = CURDATE() THEN 2 ELSE 1 END AS TRAFFICLIGHTID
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

-- provisional: owned by 04_catalogues.sql
CREATE PROCEDURE IF NOT EXISTS usp_GetRegion(IN IsActive BOOLEAN)
BEGIN
  SELECT r.RegionID AS REGIONID, r.RegionName AS REGIONNAME, r.IsActive AS ISACTIVE
  FROM Region r WHERE (NOT IFNULL(IsActive, FALSE) OR r.IsActive) ORDER BY r.RegionName;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_GetActionPriority()
BEGIN
  SELECT p.ActionPriorityID AS ACTIONPRIORITYID, p.ActionPriorityName AS ACTIONPRIORITYNAME
  FROM ActionPriority p ORDER BY p.ActionPriorityID;
END$$
-- end provisional

-- provisional: owned by 05_clients.sql
CREATE PROCEDURE IF NOT EXISTS usp_GetAddress(IN AddressID INT)
BEGIN
  SELECT a.AddressID AS ADDRESSID, a.Address1 AS ADDRESS1, a.Address2 AS ADDRESS2, a.Address3 AS ADDRESS3,
         a.Town AS TOWN, a.County AS COUNTY, a.Postcode AS POSTCODE, a.Country AS COUNTRY, NULL AS POSTCODEURL
  FROM Address a WHERE a.AddressID = AddressID;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_SaveAddress(IN Address1 VARCHAR(100), IN Address2 VARCHAR(100), IN Address3 VARCHAR(100),
  INOUT AddressID INT, IN Country VARCHAR(100), IN County VARCHAR(100), IN Postcode VARCHAR(20), IN Town VARCHAR(100))
BEGIN
  IF AddressID IS NULL THEN
    INSERT INTO Address (Address1, Address2, Address3, Town, County, Postcode, Country)
    VALUES (Address1, Address2, Address3, Town, County, Postcode, Country);
    SET AddressID = LAST_INSERT_ID();
  ELSE
    UPDATE Address a SET a.Address1 = Address1, a.Address2 = Address2, a.Address3 = Address3, a.Town = Town,
      a.County = County, a.Postcode = Postcode, a.Country = Country WHERE a.AddressID = AddressID;
  END IF;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_GetContact(IN ClientID INT, IN ContactID INT, IN IsActive BOOLEAN, IN SupplierID INT)
BEGIN
  SELECT c.ContactID AS CONTACTID, c.ClientID AS CLIENTID, c.SupplierID AS SUPPLIERID, c.TitleID AS TITLEID,
         c.FirstName AS FIRSTNAME, c.LastName AS LASTNAME, CONCAT_WS(' ', c.FirstName, c.LastName) AS CONTACTSHORTNAME,
         c.Position AS POSITION, c.Department AS DEPARTMENT, c.OfficePhone AS OFFICEPHONE, c.MobilePhone AS MOBILEPHONE,
         c.HomePhone AS HOMEPHONE, c.FaxNo AS FAXNO, c.EmailAddress AS EMAILADDRESS, c.Notes AS NOTES,
         c.IsActive AS ISACTIVE, c.IsInstallationContact AS ISINSTALLATIONCONTACT, c.IsInvoiceContact AS ISINVOICECONTACT,
         c.IsKeyContact AS ISKEYCONTACT, c.IsSalesContact AS ISSALESCONTACT, c.IsTechnicalContact AS ISTECHNICALCONTACT
  FROM Contact c
  WHERE (ClientID IS NULL OR c.ClientID = ClientID) AND (SupplierID IS NULL OR c.SupplierID = SupplierID)
    AND (ContactID IS NULL OR c.ContactID = ContactID) AND (NOT IFNULL(IsActive, FALSE) OR c.IsActive)
  ORDER BY c.LastName, c.FirstName;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_SaveContact(IN ClientID INT, INOUT ContactID INT, IN Department VARCHAR(100),
  IN EmailAddress VARCHAR(255), IN FaxNo VARCHAR(50), IN FirstName VARCHAR(50), IN HomePhone VARCHAR(50), IN IsActive BOOLEAN,
  IN IsInstallationContact BOOLEAN, IN IsInvoiceContact BOOLEAN, IN IsKeyContact BOOLEAN, IN IsSalesContact BOOLEAN,
  IN IsTechnicalContact BOOLEAN, IN LastName VARCHAR(50), IN MobilePhone VARCHAR(50), IN Notes TEXT, IN OfficePhone VARCHAR(50),
  IN Position VARCHAR(100), IN SupplierID INT, IN TitleID INT)
BEGIN
  IF NULLIF(TRIM(LastName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Last Name.';
  END IF;
  IF ContactID IS NULL THEN
    INSERT INTO Contact (ClientID, SupplierID, TitleID, FirstName, LastName, Position, Department, OfficePhone, MobilePhone,
      HomePhone, FaxNo, EmailAddress, Notes, IsActive, IsInstallationContact, IsInvoiceContact, IsKeyContact, IsSalesContact,
      IsTechnicalContact)
    VALUES (ClientID, SupplierID, TitleID, FirstName, LastName, Position, Department, OfficePhone, MobilePhone, HomePhone,
      FaxNo, EmailAddress, Notes, IFNULL(IsActive, TRUE), IFNULL(IsInstallationContact, FALSE), IFNULL(IsInvoiceContact, FALSE),
      IFNULL(IsKeyContact, FALSE), IFNULL(IsSalesContact, FALSE), IFNULL(IsTechnicalContact, FALSE));
    SET ContactID = LAST_INSERT_ID();
  ELSE
    UPDATE Contact c SET c.TitleID = TitleID, c.FirstName = FirstName, c.LastName = LastName, c.Position = Position,
      c.Department = Department, c.OfficePhone = OfficePhone, c.MobilePhone = MobilePhone, c.HomePhone = HomePhone,
      c.FaxNo = FaxNo, c.EmailAddress = EmailAddress, c.Notes = Notes, c.IsActive = IFNULL(IsActive, TRUE),
      c.IsInstallationContact = IFNULL(IsInstallationContact, FALSE), c.IsInvoiceContact = IFNULL(IsInvoiceContact, FALSE),
      c.IsKeyContact = IFNULL(IsKeyContact, FALSE), c.IsSalesContact = IFNULL(IsSalesContact, FALSE),
      c.IsTechnicalContact = IFNULL(IsTechnicalContact, FALSE)
    WHERE c.ContactID = ContactID;
  END IF;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_GetContact_SimpleList(IN ClientID INT, IN IsActive BOOLEAN, IN SupplierID INT)
BEGIN
  SELECT c.ContactID AS CONTACTID, CONCAT_WS(' ', c.FirstName, c.LastName) AS CONTACTSHORTNAME
  FROM Contact c
  WHERE (ClientID IS NULL OR c.ClientID = ClientID) AND (SupplierID IS NULL OR c.SupplierID = SupplierID)
    AND (NOT IFNULL(IsActive, FALSE) OR c.IsActive)
  ORDER BY c.LastName, c.FirstName;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_GetContactLog(IN ClientID INT, IN ContactID INT, IN ContactLogID INT, IN SupplierID INT)
BEGIN
  SELECT l.ContactLogID AS CONTACTLOGID, l.ClientID AS CLIENTID, l.SupplierID AS SUPPLIERID, l.ContactID AS CONTACTID,
         CONCAT_WS(' ', ct.FirstName, ct.LastName) AS CONTACTNAME, l.Subject AS SUBJECT, l.Notes AS NOTES,
         l.ActionDate AS ACTIONDATE, l.ActionByUID AS ACTIONBYUID, ab.UserInitials AS ACTIONBYUSERINITIALS,
         l.ActionPriorityID AS ACTIONPRIORITYID, p.ActionPriorityName AS ACTIONPRIORITYNAME,
         l.CompletedDateTime AS COMPLETEDDATETIME, l.CompletedByUID AS COMPLETEDBYUID,
         l.AddedDateTime AS ADDEDDATETIME, ad.UserInitials AS ADDEDBYUSERINITIALS,
         CASE WHEN l.CompletedDateTime IS NOT NULL THEN 'Completed' WHEN l.ActionDate IS NOT NULL THEN 'Open' ELSE 'Note' END
           AS CONTACTLOGSTATUSNAME,
         CASE WHEN l.CompletedDateTime IS NOT NULL OR l.ActionDate IS NULL THEN 12 WHEN l.ActionDate < CURDATE() THEN 3
              WHEN l.ActionDate = CURDATE() THEN 2 ELSE 1 END AS TRAFFICLIGHTID
  FROM ContactLog l
  LEFT JOIN Contact ct ON ct.ContactID = l.ContactID
  LEFT JOIN DBUser ab ON ab.DBUserID = l.ActionByUID
  LEFT JOIN DBUser ad ON ad.DBUserID = l.AddedByUID
  LEFT JOIN ActionPriority p ON p.ActionPriorityID = l.ActionPriorityID
  WHERE (ClientID IS NULL OR l.ClientID = ClientID) AND (SupplierID IS NULL OR l.SupplierID = SupplierID)
    AND (ContactID IS NULL OR l.ContactID = ContactID) AND (ContactLogID IS NULL OR l.ContactLogID = ContactLogID)
  ORDER BY l.AddedDateTime DESC, l.ContactLogID DESC;
END$$
CREATE PROCEDURE IF NOT EXISTS usp_DeleteContactLog(IN ContactLogID INT)
BEGIN
  DELETE FROM ContactLog WHERE ContactLog.ContactLogID = ContactLogID;
END$$
-- end provisional

DELIMITER ;
