-- MIRELIA database, clients area: addresses, clients, contacts and the contact log, with the
-- procedures of the client screens, the address, contact and contact log editors and the client
-- reports. Contacts and contact log entries belong to a client or to a supplier (SupplierID, the
-- suppliers area's key).

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE Address (
  AddressID INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Address1  VARCHAR(100) NULL,
  Address2  VARCHAR(100) NULL,
  Address3  VARCHAR(100) NULL,
  Town      VARCHAR(100) NULL,
  County    VARCHAR(100) NULL,
  Postcode  VARCHAR(20)  NULL,
  Country   VARCHAR(100) NULL
);

-- An address's region follows from the letters its postcode starts with (its postcode area).
CREATE TABLE RegionPostcodeArea (
  PostcodeArea VARCHAR(2) NOT NULL PRIMARY KEY,
  RegionID     INT        NOT NULL
);

CREATE TABLE Client (
  ClientID               INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ClientName             VARCHAR(100)  NOT NULL,
  ClientNotes            VARCHAR(2000) NULL,
  ApplicationCode        VARCHAR(50)   NULL,
  BusinessCode           VARCHAR(50)   NULL,
  MaterialCode           VARCHAR(50)   NULL,
  NatureOfBusiness       VARCHAR(255)  NULL,
  NumberOfEmployees      INT           NULL,
  TelephoneNumber        VARCHAR(50)   NULL,
  VATNumber              VARCHAR(50)   NULL,
  IsRepeatCustomer       BOOLEAN       NOT NULL DEFAULT FALSE,
  MainAddressID          INT           NULL REFERENCES Address (AddressID),
  InvoiceAddressID       INT           NULL REFERENCES Address (AddressID),
  RelationshipContactUID INT           NULL REFERENCES DBUser (DBUserID)
);

CREATE TABLE Contact (
  ContactID             INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ClientID              INT          NULL REFERENCES Client (ClientID),
  SupplierID            INT          NULL,
  TitleID               INT          NULL REFERENCES Title (TitleID),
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

CREATE TABLE ContactLog (
  ContactLogID      INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ClientID          INT          NULL REFERENCES Client (ClientID),
  SupplierID        INT          NULL,
  ContactID         INT          NULL REFERENCES Contact (ContactID),
  Subject           VARCHAR(255) NOT NULL,
  Notes             TEXT         NOT NULL,
  ActionDate        DATE         NULL,
  ActionByUID       INT          NULL REFERENCES DBUser (DBUserID),
  ActionPriorityID  INT          NULL REFERENCES ActionPriority (ActionPriorityID),
  CompletedDateTime DATETIME     NULL,
  CompletedByUID    INT          NULL REFERENCES DBUser (DBUserID),
  AddedDateTime     DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP,
  AddedByUID        INT          NULL REFERENCES DBUser (DBUserID)
);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- The region of a postcode: the one its leading letters (e.g. 'SW' of 'SW1A 1AA') map to.
CREATE FUNCTION fn_PostcodeRegionID(Postcode VARCHAR(20)) RETURNS INT READS SQL DATA
BEGIN
  RETURN (SELECT a.RegionID FROM RegionPostcodeArea a
          WHERE a.PostcodeArea = REGEXP_SUBSTR(UPPER(TRIM(Postcode)), '^[A-Z]{1,2}'));
END$$

-- An address as one text, its lines joined by commas.
CREATE FUNCTION fn_FullAddress(AddressID INT) RETURNS VARCHAR(700) READS SQL DATA
BEGIN
  RETURN (SELECT NULLIF(CONCAT_WS(', ', NULLIF(a.Address1, ''), NULLIF(a.Address2, ''), NULLIF(a.Address3, ''),
                                  NULLIF(a.Town, ''), NULLIF(a.County, ''), NULLIF(a.Postcode, ''), NULLIF(a.Country, '')), '')
          FROM Address a WHERE a.AddressID = AddressID);
END$$

CREATE PROCEDURE usp_GetAddress(IN AddressID INT)
BEGIN
  SELECT a.AddressID AS ADDRESSID, a.Address1 AS ADDRESS1, a.Address2 AS ADDRESS2, a.Address3 AS ADDRESS3,
         a.Town AS TOWN, a.County AS COUNTY, a.Postcode AS POSTCODE, a.Country AS COUNTRY,
         CONCAT('https://www.openstreetmap.org/search?query=', REPLACE(TRIM(a.Postcode), ' ', '%20')) AS POSTCODEURL
  FROM Address a
  WHERE a.AddressID = AddressID;
END$$

CREATE PROCEDURE usp_SaveAddress(IN Address1 VARCHAR(100), IN Address2 VARCHAR(100), IN Address3 VARCHAR(100), INOUT AddressID INT,
  IN Country VARCHAR(100), IN County VARCHAR(100), IN Postcode VARCHAR(20), IN Town VARCHAR(100))
BEGIN
  IF AddressID IS NULL THEN
    INSERT INTO Address (Address1, Address2, Address3, Town, County, Postcode, Country)
    VALUES (Address1, Address2, Address3, Town, County, UPPER(TRIM(Postcode)), Country);
    SET AddressID = LAST_INSERT_ID();
  ELSE
    UPDATE Address a
    SET a.Address1 = Address1, a.Address2 = Address2, a.Address3 = Address3, a.Town = Town, a.County = County,
        a.Postcode = UPPER(TRIM(Postcode)), a.Country = Country
    WHERE a.AddressID = AddressID;
  END IF;
END$$

-- Clients. Filters: text in the name, reference, codes, notes or main address; the main address's
-- region; the relationship contact.
CREATE PROCEDURE usp_GetClient(IN DBSearchText VARCHAR(100), IN ClientID INT, IN MainRegionID INT, IN RelationshipContactUID INT)
BEGIN
  SELECT c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, c.ClientNotes AS CLIENTNOTES,
         CAST(c.ClientID AS CHAR) AS CLIENTREFERENCENUMBER,
         c.ApplicationCode AS APPLICATIONCODE, c.BusinessCode AS BUSINESSCODE, c.MaterialCode AS MATERIALCODE,
         c.NatureOfBusiness AS NATUREOFBUSINESS, c.NumberOfEmployees AS NUMBEROFEMPLOYEES,
         c.TelephoneNumber AS TELEPHONENUMBER, c.VATNumber AS VATNUMBER,
         c.IsRepeatCustomer AS ISREPEATCUSTOMER, IF(c.IsRepeatCustomer, 'Yes', 'No') AS ISREPEATCUSTOMERTEXT,
         c.RelationshipContactUID AS RELATIONSHIPCONTACTUID,
         c.MainAddressID AS MAINADDRESSID, m.Address1 AS MAINADDRESS1, m.Address2 AS MAINADDRESS2, m.Address3 AS MAINADDRESS3,
         m.Town AS MAINTOWN, m.County AS MAINCOUNTY, m.Postcode AS MAINPOSTCODE,
         mr.RegionID AS MAINREGIONID, mr.RegionName AS MAINREGIONNAME,
         fn_FullAddress(c.MainAddressID) AS MAINFULLADDRESS,
         NULLIF(CONCAT_WS(', ', fn_FullAddress(c.MainAddressID), mr.RegionName), '') AS MAINFULLADDRESSANDREGION,
         c.InvoiceAddressID AS INVOICEADDRESSID, i.Address1 AS INVOICEADDRESS1, i.Address2 AS INVOICEADDRESS2,
         i.Address3 AS INVOICEADDRESS3, i.Town AS INVOICETOWN, i.County AS INVOICECOUNTY, i.Postcode AS INVOICEPOSTCODE,
         ir.RegionName AS INVOICEREGIONNAME,
         (SELECT COUNT(*) FROM Contact t WHERE t.ClientID = c.ClientID) AS CONTACTCOUNT,
         (SELECT COUNT(*) FROM ContactLog l WHERE l.ClientID = c.ClientID) AS CONTACTLOGCOUNT
  FROM Client c
  LEFT JOIN Address m ON m.AddressID = c.MainAddressID
  LEFT JOIN Region mr ON mr.RegionID = fn_PostcodeRegionID(m.Postcode)
  LEFT JOIN Address i ON i.AddressID = c.InvoiceAddressID
  LEFT JOIN Region ir ON ir.RegionID = fn_PostcodeRegionID(i.Postcode)
  WHERE (ClientID IS NULL OR c.ClientID = ClientID)
    AND (MainRegionID IS NULL OR mr.RegionID = MainRegionID)
    AND (RelationshipContactUID IS NULL OR c.RelationshipContactUID = RelationshipContactUID)
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', c.ClientName, c.ClientID, c.ApplicationCode, c.BusinessCode, c.MaterialCode, c.NatureOfBusiness,
                      c.ClientNotes, fn_FullAddress(c.MainAddressID)) LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY c.ClientName;
END$$

CREATE PROCEDURE usp_SaveClient(IN ApplicationCode VARCHAR(50), IN BusinessCode VARCHAR(50), INOUT ClientID INT,
  IN ClientName VARCHAR(100), IN ClientNotes VARCHAR(2000), IN InvoiceAddressID INT, IN IsRepeatCustomer BOOLEAN,
  IN MainAddressID INT, IN MaterialCode VARCHAR(50), IN NatureOfBusiness VARCHAR(255), IN NumberOfEmployees INT,
  IN RelationshipContactUID INT, IN TelephoneNumber VARCHAR(50), IN VATNumber VARCHAR(50))
BEGIN
  IF NULLIF(TRIM(ClientName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Client Name.';
  END IF;
  IF ClientID IS NULL THEN
    INSERT INTO Client (ClientName, ClientNotes, ApplicationCode, BusinessCode, MaterialCode, NatureOfBusiness, NumberOfEmployees,
                        TelephoneNumber, VATNumber, IsRepeatCustomer, MainAddressID, InvoiceAddressID, RelationshipContactUID)
    VALUES (TRIM(ClientName), ClientNotes, ApplicationCode, BusinessCode, MaterialCode, NatureOfBusiness, NumberOfEmployees,
            TelephoneNumber, VATNumber, IFNULL(IsRepeatCustomer, FALSE), MainAddressID, InvoiceAddressID, RelationshipContactUID);
    SET ClientID = LAST_INSERT_ID();
  ELSE
    UPDATE Client c
    SET c.ClientName = TRIM(ClientName), c.ClientNotes = ClientNotes, c.ApplicationCode = ApplicationCode,
        c.BusinessCode = BusinessCode, c.MaterialCode = MaterialCode, c.NatureOfBusiness = NatureOfBusiness,
        c.NumberOfEmployees = NumberOfEmployees, c.TelephoneNumber = TelephoneNumber, c.VATNumber = VATNumber,
        c.IsRepeatCustomer = IFNULL(IsRepeatCustomer, FALSE), c.MainAddressID = MainAddressID,
        c.InvoiceAddressID = InvoiceAddressID, c.RelationshipContactUID = RelationshipContactUID
    WHERE c.ClientID = ClientID;
  END IF;
END$$

-- A client goes with its contacts, contact log and addresses; one with sales orders stays.
CREATE PROCEDURE usp_DeleteClient(IN ClientID INT)
BEGIN
  DECLARE mainAddressID, invoiceAddressID INT;
  IF EXISTS (SELECT 1 FROM SalesOrder s WHERE s.ClientID = ClientID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This client has sales orders and cannot be deleted.';
  END IF;
  SELECT c.MainAddressID, c.InvoiceAddressID INTO mainAddressID, invoiceAddressID FROM Client c WHERE c.ClientID = ClientID;
  DELETE FROM ContactLog WHERE ContactLog.ClientID = ClientID;
  DELETE FROM Contact WHERE Contact.ClientID = ClientID;
  DELETE FROM Client WHERE Client.ClientID = ClientID;
  DELETE FROM Address WHERE Address.AddressID IN (mainAddressID, invoiceAddressID);
END$$

CREATE PROCEDURE usp_GetClient_List(IN DBSearchText VARCHAR(100), IN MainRegionID INT, IN RelationshipContactUID INT)
BEGIN
  SELECT c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME, c.ClientNotes AS CLIENTNOTES,
         CAST(c.ClientID AS CHAR) AS CLIENTREFERENCENUMBER,
         c.ApplicationCode AS APPLICATIONCODE, c.BusinessCode AS BUSINESSCODE, c.MaterialCode AS MATERIALCODE,
         c.NatureOfBusiness AS NATUREOFBUSINESS, c.NumberOfEmployees AS NUMBEROFEMPLOYEES, c.VATNumber AS VATNUMBER,
         c.IsRepeatCustomer AS ISREPEATCUSTOMER, mr.RegionID AS MAINREGIONID, mr.RegionName AS MAINREGIONNAME,
         c.RelationshipContactUID AS RELATIONSHIPCONTACTUID, u.DisplayName AS RELATIONSHIPCONTACTUSERDISPLAYNAME
  FROM Client c
  LEFT JOIN Address m ON m.AddressID = c.MainAddressID
  LEFT JOIN Region mr ON mr.RegionID = fn_PostcodeRegionID(m.Postcode)
  LEFT JOIN DBUser u ON u.DBUserID = c.RelationshipContactUID
  WHERE (MainRegionID IS NULL OR mr.RegionID = MainRegionID)
    AND (RelationshipContactUID IS NULL OR c.RelationshipContactUID = RelationshipContactUID)
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', c.ClientName, c.ClientID, c.ApplicationCode, c.BusinessCode, c.MaterialCode, c.NatureOfBusiness,
                      c.ClientNotes, fn_FullAddress(c.MainAddressID)) LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY c.ClientName;
END$$

CREATE PROCEDURE usp_GetClient_Search(IN DBSearchText VARCHAR(100), IN ClientID INT)
BEGIN
  SELECT c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME
  FROM Client c
  WHERE (ClientID IS NULL OR c.ClientID = ClientID)
    AND (NULLIF(DBSearchText, '') IS NULL OR c.ClientName LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY c.ClientName;
END$$

CREATE PROCEDURE usp_GetClient_SimpleList()
BEGIN
  SELECT c.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME FROM Client c ORDER BY c.ClientName;
END$$

-- Contacts of a client or of a supplier. IsActive True: active contacts only.
CREATE PROCEDURE usp_GetContact(IN ClientID INT, IN ContactID INT, IN IsActive BOOLEAN, IN SupplierID INT)
BEGIN
  SELECT t.ContactID AS CONTACTID, t.ClientID AS CLIENTID, t.SupplierID AS SUPPLIERID, t.TitleID AS TITLEID,
         t.FirstName AS FIRSTNAME, t.LastName AS LASTNAME,
         NULLIF(CONCAT_WS(' ', NULLIF(t.FirstName, ''), NULLIF(t.LastName, '')), '') AS CONTACTSHORTNAME,
         t.Position AS POSITION, t.Department AS DEPARTMENT, t.OfficePhone AS OFFICEPHONE, t.MobilePhone AS MOBILEPHONE,
         t.HomePhone AS HOMEPHONE, t.FaxNo AS FAXNO, t.EmailAddress AS EMAILADDRESS, t.Notes AS NOTES,
         t.IsActive AS ISACTIVE, t.IsInstallationContact AS ISINSTALLATIONCONTACT, t.IsInvoiceContact AS ISINVOICECONTACT,
         t.IsKeyContact AS ISKEYCONTACT, t.IsSalesContact AS ISSALESCONTACT, t.IsTechnicalContact AS ISTECHNICALCONTACT
  FROM Contact t
  WHERE (ClientID IS NULL OR t.ClientID = ClientID)
    AND (SupplierID IS NULL OR t.SupplierID = SupplierID)
    AND (ContactID IS NULL OR t.ContactID = ContactID)
    AND (NOT IFNULL(IsActive, FALSE) OR t.IsActive)
  ORDER BY t.IsActive DESC, t.FirstName, t.LastName;
END$$

-- One key contact per client or supplier: marking one clears the others.
CREATE PROCEDURE usp_SaveContact(IN ClientID INT, INOUT ContactID INT, IN Department VARCHAR(100), IN EmailAddress VARCHAR(255),
  IN FaxNo VARCHAR(50), IN FirstName VARCHAR(50), IN HomePhone VARCHAR(50), IN IsActive BOOLEAN, IN IsInstallationContact BOOLEAN,
  IN IsInvoiceContact BOOLEAN, IN IsKeyContact BOOLEAN, IN IsSalesContact BOOLEAN, IN IsTechnicalContact BOOLEAN,
  IN LastName VARCHAR(50), IN MobilePhone VARCHAR(50), IN Notes TEXT, IN OfficePhone VARCHAR(50), IN Position VARCHAR(100),
  IN SupplierID INT, IN TitleID INT)
BEGIN
  IF NULLIF(TRIM(FirstName), '') IS NULL AND NULLIF(TRIM(LastName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the contact''s first or last name.';
  END IF;
  IF ContactID IS NULL THEN
    INSERT INTO Contact (ClientID, SupplierID, TitleID, FirstName, LastName, Position, Department, OfficePhone, MobilePhone,
                         HomePhone, FaxNo, EmailAddress, Notes, IsActive, IsInstallationContact, IsInvoiceContact, IsKeyContact,
                         IsSalesContact, IsTechnicalContact)
    VALUES (ClientID, SupplierID, TitleID, TRIM(FirstName), TRIM(LastName), Position, Department, OfficePhone, MobilePhone,
            HomePhone, FaxNo, EmailAddress, Notes, IFNULL(IsActive, TRUE), IFNULL(IsInstallationContact, FALSE),
            IFNULL(IsInvoiceContact, FALSE), IFNULL(IsKeyContact, FALSE), IFNULL(IsSalesContact, FALSE),
            IFNULL(IsTechnicalContact, FALSE));
    SET ContactID = LAST_INSERT_ID();
  ELSE
    UPDATE Contact t
    SET t.TitleID = TitleID, t.FirstName = TRIM(FirstName), t.LastName = TRIM(LastName), t.Position = Position,
        t.Department = Department, t.OfficePhone = OfficePhone, t.MobilePhone = MobilePhone, t.HomePhone = HomePhone,
        t.FaxNo = FaxNo, t.EmailAddress = EmailAddress, t.Notes = Notes, t.IsActive = IFNULL(IsActive, TRUE),
        t.IsInstallationContact = IFNULL(IsInstallationContact, FALSE), t.IsInvoiceContact = IFNULL(IsInvoiceContact, FALSE),
        t.IsKeyContact = IFNULL(IsKeyContact, FALSE), t.IsSalesContact = IFNULL(IsSalesContact, FALSE),
        t.IsTechnicalContact = IFNULL(IsTechnicalContact, FALSE)
    WHERE t.ContactID = ContactID;
  END IF;
  IF IsKeyContact THEN
    UPDATE Contact t SET t.IsKeyContact = FALSE
    WHERE t.ContactID <> ContactID
      AND ((ClientID IS NOT NULL AND t.ClientID = ClientID) OR (SupplierID IS NOT NULL AND t.SupplierID = SupplierID));
  END IF;
END$$

-- A contact's log entries stay, without the contact.
CREATE PROCEDURE usp_DeleteContact(IN ContactID INT)
BEGIN
  UPDATE ContactLog l SET l.ContactID = NULL WHERE l.ContactID = ContactID;
  DELETE FROM Contact WHERE Contact.ContactID = ContactID;
END$$

-- IsActive True (a new log entry): active contacts only.
CREATE PROCEDURE usp_GetContact_SimpleList(IN ClientID INT, IN IsActive BOOLEAN, IN SupplierID INT)
BEGIN
  SELECT t.ContactID AS CONTACTID,
         CONCAT(IFNULL(NULLIF(CONCAT_WS(' ', NULLIF(t.FirstName, ''), NULLIF(t.LastName, '')), ''), '?'),
                IF(t.IsActive, '', ' (inactive)')) AS CONTACTSHORTNAME
  FROM Contact t
  WHERE (ClientID IS NULL OR t.ClientID = ClientID)
    AND (SupplierID IS NULL OR t.SupplierID = SupplierID)
    AND (NOT IFNULL(IsActive, FALSE) OR t.IsActive)
  ORDER BY t.FirstName, t.LastName;
END$$

-- Contact log of a client or a supplier. Traffic light (Enums.TrafficLight): completed Green,
-- action due today Amber, overdue Red, otherwise White.
CREATE PROCEDURE usp_GetContactLog(IN ClientID INT, IN ContactID INT, IN ContactLogID INT, IN SupplierID INT)
BEGIN
  SELECT l.ContactLogID AS CONTACTLOGID, l.ClientID AS CLIENTID, l.SupplierID AS SUPPLIERID, l.ContactID AS CONTACTID,
         NULLIF(CONCAT_WS(' ', NULLIF(t.FirstName, ''), NULLIF(t.LastName, '')), '') AS CONTACTNAME,
         l.Subject AS SUBJECT, l.Notes AS NOTES, l.ActionDate AS ACTIONDATE, l.ActionByUID AS ACTIONBYUID,
         ab.UserInitials AS ACTIONBYUSERINITIALS, l.ActionPriorityID AS ACTIONPRIORITYID, p.ActionPriorityName AS ACTIONPRIORITYNAME,
         l.CompletedDateTime AS COMPLETEDDATETIME, l.CompletedByUID AS COMPLETEDBYUID,
         l.AddedDateTime AS ADDEDDATETIME, l.AddedByUID AS ADDEDBYUID, ad.UserInitials AS ADDEDBYUSERINITIALS,
         CASE WHEN l.CompletedDateTime IS NOT NULL THEN 'Completed' WHEN l.ActionDate < CURDATE() THEN 'Overdue'
              WHEN l.ActionDate = CURDATE() THEN 'Due Today' ELSE 'Open' END AS CONTACTLOGSTATUSNAME,
         CASE WHEN l.CompletedDateTime IS NOT NULL THEN 1 WHEN l.ActionDate < CURDATE() THEN 3
              WHEN l.ActionDate = CURDATE() THEN 2 ELSE 6 END AS TRAFFICLIGHTID
  FROM ContactLog l
  LEFT JOIN Contact t ON t.ContactID = l.ContactID
  LEFT JOIN DBUser ab ON ab.DBUserID = l.ActionByUID
  LEFT JOIN DBUser ad ON ad.DBUserID = l.AddedByUID
  LEFT JOIN ActionPriority p ON p.ActionPriorityID = l.ActionPriorityID
  WHERE (ClientID IS NULL OR l.ClientID = ClientID)
    AND (SupplierID IS NULL OR l.SupplierID = SupplierID)
    AND (ContactID IS NULL OR l.ContactID = ContactID)
    AND (ContactLogID IS NULL OR l.ContactLogID = ContactLogID)
  ORDER BY l.AddedDateTime DESC, l.ContactLogID DESC;
END$$

CREATE PROCEDURE usp_SaveContactLog_Client(IN ActionByUID INT, IN ActionDate DATE, IN ActionPriorityID INT, IN ClientID INT,
  IN CompletedByUID INT, IN CompletedDateTime DATETIME, IN ContactID INT, INOUT ContactLogID INT, IN Notes TEXT,
  IN Subject VARCHAR(255))
BEGIN
  IF NULLIF(TRIM(Subject), '') IS NULL OR NULLIF(TRIM(Notes), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Subject and Notes.';
  END IF;
  IF ContactLogID IS NULL THEN
    INSERT INTO ContactLog (ClientID, ContactID, Subject, Notes, ActionDate, ActionByUID, ActionPriorityID, CompletedDateTime,
                            CompletedByUID, AddedByUID)
    VALUES (ClientID, ContactID, TRIM(Subject), Notes, ActionDate, ActionByUID, ActionPriorityID, CompletedDateTime,
            CompletedByUID, fn_SessionDBUserID());
    SET ContactLogID = LAST_INSERT_ID();
  ELSE
    UPDATE ContactLog l
    SET l.ContactID = ContactID, l.Subject = TRIM(Subject), l.Notes = Notes, l.ActionDate = ActionDate,
        l.ActionByUID = ActionByUID, l.ActionPriorityID = ActionPriorityID, l.CompletedDateTime = CompletedDateTime,
        l.CompletedByUID = CompletedByUID
    WHERE l.ContactLogID = ContactLogID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteContactLog(IN ContactLogID INT)
BEGIN
  DELETE FROM ContactLog WHERE ContactLog.ContactLogID = ContactLogID;
END$$

DELIMITER ;

-- Seed rows -----------------------------------------------------------------------------------

-- The postcode areas of the regions (by region name, as 04_catalogues.sql seeds them).
INSERT INTO RegionPostcodeArea (PostcodeArea, RegionID)
SELECT a.PostcodeArea, r.RegionID
FROM (SELECT 'AB' AS PostcodeArea, 'Scotland' AS RegionName UNION ALL SELECT 'DD', 'Scotland' UNION ALL SELECT 'DG', 'Scotland'
      UNION ALL SELECT 'EH', 'Scotland' UNION ALL SELECT 'FK', 'Scotland' UNION ALL SELECT 'G', 'Scotland'
      UNION ALL SELECT 'IV', 'Scotland' UNION ALL SELECT 'KA', 'Scotland' UNION ALL SELECT 'KY', 'Scotland'
      UNION ALL SELECT 'ML', 'Scotland' UNION ALL SELECT 'PA', 'Scotland' UNION ALL SELECT 'PH', 'Scotland'
      UNION ALL SELECT 'TD', 'Scotland'
      UNION ALL SELECT 'BD', 'North' UNION ALL SELECT 'BB', 'North' UNION ALL SELECT 'BL', 'North' UNION ALL SELECT 'CA', 'North'
      UNION ALL SELECT 'DH', 'North' UNION ALL SELECT 'DL', 'North' UNION ALL SELECT 'HD', 'North' UNION ALL SELECT 'HG', 'North'
      UNION ALL SELECT 'HU', 'North' UNION ALL SELECT 'HX', 'North' UNION ALL SELECT 'L', 'North' UNION ALL SELECT 'LA', 'North'
      UNION ALL SELECT 'LS', 'North' UNION ALL SELECT 'M', 'North' UNION ALL SELECT 'NE', 'North' UNION ALL SELECT 'OL', 'North'
      UNION ALL SELECT 'PR', 'North' UNION ALL SELECT 'S', 'North' UNION ALL SELECT 'SR', 'North' UNION ALL SELECT 'TS', 'North'
      UNION ALL SELECT 'WA', 'North' UNION ALL SELECT 'WF', 'North' UNION ALL SELECT 'WN', 'North' UNION ALL SELECT 'YO', 'North'
      UNION ALL SELECT 'B', 'Midlands' UNION ALL SELECT 'CV', 'Midlands' UNION ALL SELECT 'DE', 'Midlands'
      UNION ALL SELECT 'DY', 'Midlands' UNION ALL SELECT 'LE', 'Midlands' UNION ALL SELECT 'NG', 'Midlands'
      UNION ALL SELECT 'NN', 'Midlands' UNION ALL SELECT 'ST', 'Midlands' UNION ALL SELECT 'WS', 'Midlands'
      UNION ALL SELECT 'WV', 'Midlands' UNION ALL SELECT 'LN', 'Midlands' UNION ALL SELECT 'TF', 'Midlands'
      UNION ALL SELECT 'CF', 'Wales' UNION ALL SELECT 'LL', 'Wales' UNION ALL SELECT 'NP', 'Wales' UNION ALL SELECT 'SA', 'Wales'
      UNION ALL SELECT 'LD', 'Wales' UNION ALL SELECT 'SY', 'Wales'
      UNION ALL SELECT 'E', 'South East' UNION ALL SELECT 'EC', 'South East' UNION ALL SELECT 'N', 'South East'
      UNION ALL SELECT 'NW', 'South East' UNION ALL SELECT 'SE', 'South East' UNION ALL SELECT 'SW', 'South East'
      UNION ALL SELECT 'W', 'South East' UNION ALL SELECT 'WC', 'South East' UNION ALL SELECT 'BR', 'South East'
      UNION ALL SELECT 'CR', 'South East' UNION ALL SELECT 'GU', 'South East' UNION ALL SELECT 'ME', 'South East'
      UNION ALL SELECT 'OX', 'South East' UNION ALL SELECT 'RG', 'South East' UNION ALL SELECT 'RH', 'South East'
      UNION ALL SELECT 'SL', 'South East' UNION ALL SELECT 'TN', 'South East' UNION ALL SELECT 'CB', 'South East'
      UNION ALL SELECT 'CM', 'South East' UNION ALL SELECT 'LU', 'South East' UNION ALL SELECT 'MK', 'South East'
      UNION ALL SELECT 'BA', 'South West' UNION ALL SELECT 'BH', 'South West' UNION ALL SELECT 'BS', 'South West'
      UNION ALL SELECT 'EX', 'South West' UNION ALL SELECT 'GL', 'South West' UNION ALL SELECT 'PL', 'South West'
      UNION ALL SELECT 'SN', 'South West' UNION ALL SELECT 'SP', 'South West' UNION ALL SELECT 'TA', 'South West'
      UNION ALL SELECT 'TQ', 'South West' UNION ALL SELECT 'TR', 'South West'
      UNION ALL SELECT 'BT', 'Northern Ireland') a
JOIN Region r ON r.RegionName = a.RegionName;
