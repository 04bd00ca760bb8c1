-- MIRELIA database, security area: users, roles, security groups and the role permissions per
-- group, with the procedures that log a user in and load the role's permissions.
-- An app user connects as the MariaDB account {Config.AppNamespace}_{DBUser.UserName}
-- (SecurityHelper's login name); load.sh creates the seeded administrator's account.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE UserRole (
  UserRoleID        INT          NOT NULL PRIMARY KEY,
  UserRoleName      VARCHAR(50)  NOT NULL UNIQUE,
  UserRoleAdminName VARCHAR(50)  NULL,
  SQLRoleName       VARCHAR(50)  NOT NULL,
  IsWebUser         BOOLEAN      NOT NULL DEFAULT FALSE,
  IsSystem          BOOLEAN      NOT NULL DEFAULT FALSE
);

-- Enums.DBPermissionType
CREATE TABLE PermissionType (
  PermissionTypeID   INT         NOT NULL PRIMARY KEY,
  PermissionTypeName VARCHAR(50) NOT NULL
);

-- Constants.SecurityGroup names; the IDs of Enums.DBSecurityGroup
CREATE TABLE SecurityGroup (
  SecurityGroupID   INT         NOT NULL PRIMARY KEY,
  SecurityGroupName VARCHAR(50) NOT NULL UNIQUE
);

CREATE TABLE UserRoleSecurity (
  UserRoleSecurityID INT NOT NULL AUTO_INCREMENT UNIQUE,
  UserRoleID       INT NOT NULL REFERENCES UserRole (UserRoleID),
  SecurityGroupID  INT NOT NULL REFERENCES SecurityGroup (SecurityGroupID),
  PermissionTypeID INT NOT NULL REFERENCES PermissionType (PermissionTypeID),
  PRIMARY KEY (UserRoleID, SecurityGroupID)
);

-- Enums.DBUserStatus
CREATE TABLE UserStatus (
  UserStatusID   INT         NOT NULL PRIMARY KEY,
  UserStatusName VARCHAR(80) NOT NULL
);

CREATE TABLE DBUser (
  DBUserID              INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  UserName              VARCHAR(50)  NOT NULL UNIQUE,
  DisplayName           VARCHAR(100) NOT NULL,
  UserInitials          VARCHAR(10)  NULL,
  EmailAddress          VARCHAR(255) NULL,
  OfficePhone           VARCHAR(50)  NULL,
  RegionID              INT          NULL,
  UserRoleID            INT          NOT NULL REFERENCES UserRole (UserRoleID),
  UserStatusID          INT          NOT NULL DEFAULT 7 REFERENCES UserStatus (UserStatusID),
  IsActive              BOOLEAN      NOT NULL DEFAULT TRUE,
  IsEngineer            BOOLEAN      NOT NULL DEFAULT FALSE,
  IsRelationshipContact BOOLEAN      NOT NULL DEFAULT FALSE,
  IsSingleSignOn        BOOLEAN      NOT NULL DEFAULT FALSE,
  HasTwoFactor          BOOLEAN      NOT NULL DEFAULT FALSE,
  IsTestSystemUser      BOOLEAN      NOT NULL DEFAULT FALSE,
  IsAutoCollapseFilterPanel BOOLEAN  NOT NULL DEFAULT FALSE,
  TemporaryPassword     VARCHAR(128) NULL,
  PasswordHash          CHAR(64)     NULL,
  PasswordDateTime      DATETIME     NULL,
  ForcedLogOutDateTime  DATETIME     NULL,
  LogOutNotes           VARCHAR(500) NULL,
  LastLoginDateTime     DATETIME     NULL
);

CREATE TABLE LoginSession (
  SessionID        INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DBUserID         INT          NOT NULL REFERENCES DBUser (DBUserID),
  ProcessID        INT          NULL,
  MachineName      VARCHAR(128) NULL,
  IsTwoFactorLogin BOOLEAN      NOT NULL DEFAULT FALSE,
  AddedDateTime    DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Seed rows -----------------------------------------------------------------------------------

INSERT INTO UserRole (UserRoleID, UserRoleName, UserRoleAdminName, SQLRoleName, IsSystem) VALUES
(1, 'Admin',  'Administrator', 'Admin',  FALSE),
(2, 'System', 'System',        'System', TRUE),
(3, 'User',   'User',          'User',   FALSE);

INSERT INTO PermissionType (PermissionTypeID, PermissionTypeName) VALUES
(1, 'Full Access'), (2, 'Read Only'), (3, 'Access Denied');

INSERT INTO SecurityGroup (SecurityGroupID, SecurityGroupName) VALUES
(101, 'Actions'), (102, 'Clients'), (103, 'Contact Log'), (104, 'Contacts'), (105, 'Delivery Options'),
(106, 'Issues'), (107, 'Jobs'), (108, 'Machine Control Systems'), (109, 'Machine Models'),
(110, 'Machine Ranges'), (111, 'Machines'), (112, 'Parts'), (113, 'Regions'), (114, 'Sales'),
(115, 'Suppliers'), (116, 'Timesheets'), (117, 'Titles'),
(142, 'System'), (143, 'Universal Full Access'), (144, 'Admin');

-- The Admin and System roles have full access to every group; the User role to every group but
-- Admin and System, which it is denied.
INSERT INTO UserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID)
SELECT r.UserRoleID, g.SecurityGroupID, IF(r.UserRoleID = 3 AND g.SecurityGroupID IN (142, 144), 3, 1)
FROM UserRole r CROSS JOIN SecurityGroup g;

INSERT INTO UserStatus (UserStatusID, UserStatusName) VALUES
(1, 'Verify Email Pending'), (2, 'Not Verified'), (3, 'Password Reset Email Pending'), (4, 'Two Factor Email Pending'),
(5, 'Valid, No Password and Password Reset Email Pending'), (6, 'Valid, No Password'), (7, 'Valid'), (8, 'Locked'),
(9, 'Locked, Password Reset Email Pending'), (10, 'Locked Until Password Reset'), (11, 'Unauthorised'), (12, 'Inactive'),
(13, 'Single Sign On Confirmation Email Pending');

-- The administrator; load.sh sets the user name and creates the MariaDB account.
INSERT INTO DBUser (DBUserID, UserName, DisplayName, UserInitials, UserRoleID) VALUES
(1, 'Admin', 'Administrator', 'ADM', 1);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- The DBUserID of the account this session logged in as ({AppNamespace}_{UserName}), or NULL.
CREATE FUNCTION fn_SessionDBUserID() RETURNS INT READS SQL DATA
BEGIN
  RETURN (SELECT u.DBUserID FROM DBUser u CROSS JOIN Config c
          WHERE CONCAT(c.AppNamespace, '_', u.UserName) = SUBSTRING_INDEX(USER(), '@', 1)
          ORDER BY c.ConfigID LIMIT 1);
END$$

-- The user columns the DBUser silos read. Filters: False (0) means no filter.
CREATE PROCEDURE usp_Permissions_GetDBUser(IN DBUserID INT, IN IsActive BOOLEAN, IN IsEngineer BOOLEAN)
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.UserName AS USERNAME, u.DisplayName AS DISPLAYNAME, u.UserInitials AS USERINITIALS,
         u.EmailAddress AS EMAILADDRESS, u.OfficePhone AS OFFICEPHONE, u.RegionID AS REGIONID,
         u.UserRoleID AS USERROLEID, r.UserRoleName AS USERROLENAME, u.UserStatusID AS USERSTATUSID,
         s.UserStatusName AS USERSTATUSNAME, u.IsActive AS ISACTIVE, u.IsEngineer AS ISENGINEER,
         u.IsRelationshipContact AS ISRELATIONSHIPCONTACT, u.IsSingleSignOn AS ISSINGLESIGNON,
         u.HasTwoFactor AS HASTWOFACTOR, r.IsWebUser AS ISWEBUSER, u.IsTestSystemUser AS ISTESTSYSTEMUSER,
         u.TemporaryPassword AS TEMPORARYPASSWORD, u.IsAutoCollapseFilterPanel AS ISAUTOCOLLAPSEFILTERPANEL
  FROM DBUser u
  JOIN UserRole r ON r.UserRoleID = u.UserRoleID
  JOIN UserStatus s ON s.UserStatusID = u.UserStatusID
  WHERE (DBUserID IS NULL OR u.DBUserID = DBUserID)
    AND (NOT IFNULL(IsActive, FALSE) OR u.IsActive)
    AND (NOT IFNULL(IsEngineer, FALSE) OR u.IsEngineer)
  ORDER BY u.DisplayName;
END$$

CREATE PROCEDURE usp_Permissions_GetDBUser_ByUserName(IN UserName VARCHAR(50))
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.UserName AS USERNAME, u.DisplayName AS DISPLAYNAME, u.UserInitials AS USERINITIALS,
         u.EmailAddress AS EMAILADDRESS, u.UserRoleID AS USERROLEID, r.UserRoleName AS USERROLENAME,
         u.UserStatusID AS USERSTATUSID, u.IsActive AS ISACTIVE, u.HasTwoFactor AS HASTWOFACTOR,
         r.IsWebUser AS ISWEBUSER
  FROM DBUser u
  JOIN UserRole r ON r.UserRoleID = u.UserRoleID
  WHERE u.UserName = UserName;
END$$

CREATE PROCEDURE usp_Permissions_GetDBUser_List(IN DBSearchText VARCHAR(100), IN IsNotSystem BOOLEAN, IN UserRoleID INT,
  IN IsCompositeActive BOOLEAN)
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.UserName AS USERNAME, u.DisplayName AS DISPLAYNAME, u.UserInitials AS USERINITIALS,
         u.EmailAddress AS EMAILADDRESS, u.OfficePhone AS OFFICEPHONE, u.UserRoleID AS USERROLEID,
         r.UserRoleName AS USERROLENAME, s.UserStatusName AS USERSTATUSNAME, u.IsActive AS ISACTIVE,
         u.IsTestSystemUser AS ISTESTSYSTEMUSER
  FROM DBUser u
  JOIN UserRole r ON r.UserRoleID = u.UserRoleID
  JOIN UserStatus s ON s.UserStatusID = u.UserStatusID
  WHERE (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', u.UserName, u.DisplayName, u.UserInitials, u.EmailAddress) LIKE CONCAT('%', DBSearchText, '%'))
    AND (NOT IFNULL(IsNotSystem, FALSE) OR NOT r.IsSystem)
    AND (UserRoleID IS NULL OR u.UserRoleID = UserRoleID)
    AND (NOT IFNULL(IsCompositeActive, FALSE) OR (u.IsActive AND u.UserStatusID NOT IN (8, 9, 10, 11, 12)))
  ORDER BY u.DisplayName;
END$$

CREATE PROCEDURE usp_Permissions_GetDBUser_SimpleList(IN IsActive BOOLEAN, IN IsEngineer BOOLEAN, IN IsRelationshipContact BOOLEAN)
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.DisplayName AS DISPLAYNAME, u.IsActive AS ISACTIVE, u.IsEngineer AS ISENGINEER,
         u.IsRelationshipContact AS ISRELATIONSHIPCONTACT
  FROM DBUser u
  WHERE (NOT IFNULL(IsActive, FALSE) OR u.IsActive)
    AND (NOT IFNULL(IsEngineer, FALSE) OR u.IsEngineer)
    AND (NOT IFNULL(IsRelationshipContact, FALSE) OR u.IsRelationshipContact)
  ORDER BY u.DisplayName;
END$$

-- Roles. IsNotCurrent: only roles whose SQL role does not exist yet on the server.
CREATE PROCEDURE usp_Permissions_GetDBUserRole(IN IsNotCurrent BOOLEAN, IN IsNotSystem BOOLEAN, IN IsWebUser BOOLEAN, IN UserRoleID INT)
BEGIN
  SELECT r.UserRoleID AS USERROLEID, r.UserRoleName AS USERROLENAME, r.UserRoleAdminName AS USERROLEADMINNAME,
         r.SQLRoleName AS SQLROLENAME, r.IsWebUser AS ISWEBUSER, r.IsSystem AS ISSYSTEM
  FROM UserRole r
  WHERE (UserRoleID IS NULL OR r.UserRoleID = UserRoleID)
    AND (NOT IFNULL(IsNotSystem, FALSE) OR NOT r.IsSystem)
    AND (NOT IFNULL(IsWebUser, FALSE) OR r.IsWebUser)
    AND (NOT IFNULL(IsNotCurrent, FALSE)
         OR NOT EXISTS (SELECT 1 FROM mysql.user m WHERE m.User = r.SQLRoleName AND m.is_role = 'Y'))
  ORDER BY r.UserRoleName;
END$$

-- A row per role and security group; DBUSERID and USERNAME are the session's own user.
CREATE PROCEDURE usp_Permissions_GetPermissions(IN UserRoleID INT)
BEGIN
  DECLARE sessionUserID INT DEFAULT fn_SessionDBUserID();
  SELECT sessionUserID AS DBUSERID, u.UserName AS USERNAME, r.UserRoleID AS USERROLEID, r.UserRoleName AS USERROLENAME,
         r.UserRoleAdminName AS USERROLEADMINNAME, r.SQLRoleName AS SQLROLENAME,
         g.SecurityGroupID AS SECURITYGROUPID, g.SecurityGroupName AS SECURITYGROUPNAME,
         p.PermissionTypeID AS PERMISSIONTYPEID, p.PermissionTypeName AS PERMISSIONTYPENAME,
         fn_Bit(p.PermissionTypeID <> 3) AS ISNOTACCESSDENIED
  FROM UserRoleSecurity rs
  JOIN UserRole r ON r.UserRoleID = rs.UserRoleID
  JOIN SecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
  JOIN PermissionType p ON p.PermissionTypeID = rs.PermissionTypeID
  LEFT JOIN DBUser u ON u.DBUserID = sessionUserID
  WHERE UserRoleID IS NULL OR rs.UserRoleID = UserRoleID
  ORDER BY r.UserRoleID, g.SecurityGroupName;
END$$

-- Records a login of the session's user (or of DBUserID when given) and returns its DBUserID.
CREATE PROCEDURE usp_Permissions_ProcessLogin(INOUT DBUserID INT, IN IsTwoFactorLogin BOOLEAN, IN MachineName VARCHAR(128),
  IN ProcessID INT)
BEGIN
  DECLARE statusID INT;
  DECLARE active BOOLEAN;
  SET DBUserID = IFNULL(DBUserID, fn_SessionDBUserID());
  SELECT u.UserStatusID, u.IsActive INTO statusID, active FROM DBUser u WHERE u.DBUserID = DBUserID;
  IF statusID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This login is not a MIRELIA user.';
  ELSEIF NOT active OR statusID = 12 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This user is not active.';
  ELSEIF statusID IN (8, 9, 10, 11) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This user is locked. Please ask an administrator to reset the password.';
  END IF;
  INSERT INTO LoginSession (DBUserID, ProcessID, MachineName, IsTwoFactorLogin)
  VALUES (DBUserID, ProcessID, MachineName, IFNULL(IsTwoFactorLogin, FALSE));
  UPDATE DBUser u SET u.LastLoginDateTime = NOW() WHERE u.DBUserID = DBUserID;
END$$

CREATE PROCEDURE usp_Permissions_GetLoginSession(IN DBUserID INT)
BEGIN
  SELECT s.SessionID AS SESSIONID, s.DBUserID AS DBUSERID, s.ProcessID AS PROCESSID, s.AddedDateTime AS ADDEDDATETIME
  FROM LoginSession s
  WHERE DBUserID IS NULL OR s.DBUserID = DBUserID
  ORDER BY s.AddedDateTime DESC, s.SessionID DESC;
END$$

CREATE PROCEDURE usp_Permissions_GetDBUser_ForcedLogOut(IN DBUserID INT)
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.ForcedLogOutDateTime AS FORCEDLOGOUTDATETIME, u.LogOutNotes AS LOGOUTNOTES,
         fn_Bit((SELECT c.IsDeploymentInProgress FROM Config c ORDER BY c.ConfigID LIMIT 1)) AS ISDEPLOYMENTINPROGRESS
  FROM DBUser u
  WHERE u.DBUserID = IFNULL(DBUserID, fn_SessionDBUserID());
END$$

-- Forces the user, or every user of the role, to log out from now on.
CREATE PROCEDURE usp_Permissions_ProcessDBUser_ForcedLogOutDateTime(IN DBUserID INT, IN LogOutNotes VARCHAR(500), IN UserRoleID INT)
BEGIN
  UPDATE DBUser u SET u.ForcedLogOutDateTime = NOW(), u.LogOutNotes = LogOutNotes
  WHERE u.DBUserID = DBUserID OR u.UserRoleID = UserRoleID;
END$$

CREATE PROCEDURE usp_Permissions_SaveDBUserPassword(INOUT DBUserID INT, IN UserPassword VARCHAR(128), IN WebUID INT)
BEGIN
  SET DBUserID = IFNULL(DBUserID, IFNULL(WebUID, fn_SessionDBUserID()));
  IF NULLIF(UserPassword, '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a password.';
  ELSEIF NOT EXISTS (SELECT 1 FROM DBUser u WHERE u.DBUserID = DBUserID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The user could not be found.';
  END IF;
  UPDATE DBUser u SET u.PasswordHash = SHA2(CONCAT(u.UserName, ':', UserPassword), 256), u.PasswordDateTime = NOW(),
                      u.TemporaryPassword = NULL, u.UserStatusID = IF(u.UserStatusID IN (3, 5, 6), 7, u.UserStatusID)
  WHERE u.DBUserID = DBUserID;
  -- The user's account ({AppNamespace}_{UserName}) takes the new password when it exists.
  SET @account = (SELECT CONCAT(c.AppNamespace, '_', u.UserName) FROM DBUser u CROSS JOIN Config c
                  WHERE u.DBUserID = DBUserID ORDER BY c.ConfigID LIMIT 1);
  IF EXISTS (SELECT 1 FROM mysql.global_priv g WHERE g.User = @account AND g.Host = '%') THEN
    SET @statement = CONCAT('ALTER USER ', QUOTE(@account), '@''%'' IDENTIFIED BY ', QUOTE(UserPassword));
    PREPARE accountStatement FROM @statement;
    EXECUTE accountStatement;
    DEALLOCATE PREPARE accountStatement;
  END IF;
END$$

-- Users: a new user gets a temporary password and waits for the security refresh to create its
-- account and e-mail the password (status 5).
CREATE PROCEDURE usp_Permissions_SaveDBUser(INOUT DBUserID INT, IN DisplayName VARCHAR(100), IN EmailAddress VARCHAR(255),
  IN IsActive BOOLEAN, IN IsEngineer BOOLEAN, IN IsRelationshipContact BOOLEAN, IN OfficePhone VARCHAR(50), IN RegionID INT,
  IN UserInitials VARCHAR(10), IN UserName VARCHAR(50), IN UserRoleID INT, IN HasTwoFactor BOOLEAN)
BEGIN
  IF NULLIF(TRIM(UserName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a User Name.';
  ELSEIF NULLIF(TRIM(DisplayName), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Display Name.';
  ELSEIF NULLIF(TRIM(EmailAddress), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter an Email Address.';
  ELSEIF UserRoleID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose a User Role.';
  ELSEIF EXISTS (SELECT 1 FROM DBUser u WHERE u.UserName = TRIM(UserName) AND NOT u.DBUserID <=> DBUserID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This User Name is already taken.';
  END IF;
  IF DBUserID IS NULL THEN
    INSERT INTO DBUser (UserName, DisplayName, UserInitials, EmailAddress, OfficePhone, RegionID, UserRoleID, UserStatusID,
                        IsActive, IsEngineer, IsRelationshipContact, HasTwoFactor, TemporaryPassword)
    VALUES (TRIM(UserName), DisplayName, UserInitials, EmailAddress, OfficePhone, RegionID, UserRoleID, 5,
            IFNULL(IsActive, TRUE), IFNULL(IsEngineer, FALSE), IFNULL(IsRelationshipContact, FALSE), IFNULL(HasTwoFactor, FALSE),
            CONCAT('Tp', LEFT(REPLACE(UUID(), '-', ''), 8), '!'));
    SET DBUserID = LAST_INSERT_ID();
  ELSE
    UPDATE DBUser u SET u.UserName = TRIM(UserName), u.DisplayName = DisplayName, u.UserInitials = UserInitials,
                        u.EmailAddress = EmailAddress, u.OfficePhone = OfficePhone, u.RegionID = RegionID, u.UserRoleID = UserRoleID,
                        u.IsActive = IFNULL(IsActive, FALSE), u.IsEngineer = IFNULL(IsEngineer, FALSE),
                        u.IsRelationshipContact = IFNULL(IsRelationshipContact, FALSE), u.HasTwoFactor = IFNULL(HasTwoFactor, FALSE)
    WHERE u.DBUserID = DBUserID;
  END IF;
END$$

CREATE PROCEDURE usp_Permissions_DeleteDBUser(IN DBUserID INT)
BEGIN
  IF DBUserID = fn_SessionDBUserID() THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*You cannot delete your own user.';
  END IF;
  DELETE FROM LoginSession WHERE LoginSession.DBUserID = DBUserID;
  DELETE FROM DBUser WHERE DBUser.DBUserID = DBUserID;
END$$

-- Asks for a new temporary password, which the security refresh sets on the account and e-mails
-- (status 3; 5 when the user has no password yet; IsMissingLogin keeps the user's status).
CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetRequest(IN DBUserID INT, IN WebUID INT, IN IsMissingLogin BOOLEAN)
BEGIN
  UPDATE DBUser u SET u.TemporaryPassword = CONCAT('Tp', LEFT(REPLACE(UUID(), '-', ''), 8), '!'),
                      u.UserStatusID = IF(u.PasswordHash IS NULL OR IFNULL(IsMissingLogin, FALSE), 5, 3)
  WHERE u.DBUserID = IFNULL(DBUserID, WebUID);
END$$

-- The user's own options, read back through usp_Permissions_GetDBUser.
CREATE PROCEDURE usp_Permissions_SaveDBUser_Options(INOUT DBUserID INT, IN IsAutoCollapseFilterPanel BOOLEAN)
BEGIN
  SET DBUserID = IFNULL(DBUserID, fn_SessionDBUserID());
  UPDATE DBUser u SET u.IsAutoCollapseFilterPanel = IFNULL(IsAutoCollapseFilterPanel, FALSE) WHERE u.DBUserID = DBUserID;
END$$

-- Roles
CREATE PROCEDURE usp_Permissions_DeleteDBUserRole(IN UserRoleID INT)
BEGIN
  IF EXISTS (SELECT 1 FROM DBUser u WHERE u.UserRoleID = UserRoleID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*This role cannot be deleted while users hold it.';
  ELSEIF EXISTS (SELECT 1 FROM UserRole r WHERE r.UserRoleID = UserRoleID AND r.IsSystem) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*The System role cannot be deleted.';
  END IF;
  DELETE FROM UserRoleSecurity WHERE UserRoleSecurity.UserRoleID = UserRoleID;
  DELETE FROM UserRole WHERE UserRole.UserRoleID = UserRoleID;
END$$

-- Role permissions: a row per role and security group.
CREATE PROCEDURE usp_Permissions_GetDBUserRoleSecurity_List(IN UserRoleID INT)
BEGIN
  SELECT rs.UserRoleSecurityID AS USERROLESECURITYID, r.UserRoleID AS USERROLEID, r.UserRoleName AS USERROLENAME,
         g.SecurityGroupID AS SECURITYGROUPID, g.SecurityGroupName AS SECURITYGROUPNAME,
         p.PermissionTypeID AS PERMISSIONTYPEID, p.PermissionTypeName AS PERMISSIONTYPENAME
  FROM UserRoleSecurity rs
  JOIN UserRole r ON r.UserRoleID = rs.UserRoleID
  JOIN SecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
  JOIN PermissionType p ON p.PermissionTypeID = rs.PermissionTypeID
  WHERE UserRoleID IS NULL OR rs.UserRoleID = UserRoleID
  ORDER BY r.UserRoleName, g.SecurityGroupName;
END$$

CREATE PROCEDURE usp_Permissions_GetDBUserRoleSecurity(IN UserRoleSecurityID INT)
BEGIN
  SELECT rs.UserRoleSecurityID AS USERROLESECURITYID, r.UserRoleName AS USERROLENAME,
         g.SecurityGroupName AS SECURITYGROUPNAME, rs.PermissionTypeID AS PERMISSIONTYPEID
  FROM UserRoleSecurity rs
  JOIN UserRole r ON r.UserRoleID = rs.UserRoleID
  JOIN SecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
  WHERE rs.UserRoleSecurityID = UserRoleSecurityID;
END$$

CREATE PROCEDURE usp_Permissions_SaveDBUserRoleSecurity(INOUT UserRoleSecurityID INT, IN PermissionTypeID INT)
BEGIN
  IF PermissionTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please choose a Permission Type.';
  END IF;
  UPDATE UserRoleSecurity rs SET rs.PermissionTypeID = PermissionTypeID WHERE rs.UserRoleSecurityID = UserRoleSecurityID;
END$$

CREATE PROCEDURE usp_Permissions_GetPermissionType(IN IsNotReadOnly BOOLEAN, IN PermissionTypeID INT)
BEGIN
  SELECT p.PermissionTypeID AS PERMISSIONTYPEID, p.PermissionTypeName AS PERMISSIONTYPENAME, p.PermissionTypeName AS ADMINNAME,
         fn_Bit(p.PermissionTypeID <> 2) AS ISNOTREADONLY, fn_Bit(p.PermissionTypeID <> 3) AS ISNOTACCESSDENIED,
         fn_Bit(p.PermissionTypeID = 3) AS ISACCESSDENIED, fn_Bit(p.PermissionTypeID = 1) AS ISFULLACCESS,
         fn_Bit(p.PermissionTypeID = 2) AS ISREADONLY
  FROM PermissionType p
  WHERE (NOT IFNULL(IsNotReadOnly, FALSE) OR p.PermissionTypeID <> 2)
    AND (PermissionTypeID IS NULL OR p.PermissionTypeID = PermissionTypeID)
  ORDER BY p.PermissionTypeID;
END$$

DELIMITER ;

-- =============================================================================================
-- Security refresh (SecurityHelper.ProcessAllSecurity, run by the SecurityRefresh job): which
-- accounts, database users and roles are missing or invalid, and role memberships and grants.
-- A SQL login is the MariaDB account {AppNamespace}_{UserName}@'%', its database user the
-- account's rights on this database, a database role a MariaDB role. Only accounts of this
-- database's namespace, and roles that no other database uses, are ever touched.
-- =============================================================================================

DELIMITER $$

-- The namespace's accounts: {AppNamespace}_ followed by the user name.
CREATE FUNCTION fn_AccountPrefix() RETURNS VARCHAR(60) READS SQL DATA
BEGIN
  RETURN (SELECT CONCAT(c.AppNamespace, '_') FROM Config c ORDER BY c.ConfigID LIMIT 1);
END$$

-- The users that should have an account: all but those whose e-mail is not verified yet
-- (IsActive True: the active ones only).
CREATE PROCEDURE usp_Permissions_GetDBUser_SQLServerList(IN IsActive BOOLEAN)
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.UserName AS USERNAME, fn_Bit(u.UserStatusID IN (3, 5, 9)) AS ISALLPASSWORDRESETEMAILPENDING
  FROM DBUser u
  WHERE (NOT IFNULL(IsActive, FALSE) OR u.IsActive) AND u.UserStatusID NOT IN (1, 2)
  ORDER BY u.UserName;
END$$

-- Database users of the namespace whose user is gone or inactive.
CREATE PROCEDURE usp_Permissions_GetSQLUser_Invalid()
BEGIN
  SELECT DISTINCT SUBSTRING(d.User, CHAR_LENGTH(fn_AccountPrefix()) + 1) AS USERNAME
  FROM mysql.db d
  WHERE d.Db = DATABASE() AND LEFT(d.User, CHAR_LENGTH(fn_AccountPrefix())) = fn_AccountPrefix()
    AND NOT EXISTS (SELECT 1 FROM DBUser u WHERE u.IsActive AND CONCAT(fn_AccountPrefix(), u.UserName) = d.User)
  ORDER BY USERNAME;
END$$

-- Active users whose account exists but has no database user here.
CREATE PROCEDURE usp_Permissions_GetSQLUser_Missing()
BEGIN
  SELECT u.UserName AS USERNAME
  FROM DBUser u
  JOIN mysql.global_priv g ON g.User = CONCAT(fn_AccountPrefix(), u.UserName) AND g.Host = '%'
  WHERE u.IsActive AND NOT EXISTS (SELECT 1 FROM mysql.db d WHERE d.Db = DATABASE() AND d.User = g.User)
  ORDER BY u.UserName;
END$$

-- Roles granted on this database (and no other) that no user role names any more.
CREATE PROCEDURE usp_Permissions_GetSQLRole_Invalid()
BEGIN
  SELECT DISTINCT d.User AS SQLROLENAME
  FROM mysql.db d
  JOIN mysql.user m ON m.User = d.User AND m.is_role = 'Y'
  WHERE d.Db = DATABASE()
    AND NOT EXISTS (SELECT 1 FROM UserRole r WHERE r.SQLRoleName = d.User)
    AND NOT EXISTS (SELECT 1 FROM mysql.db o WHERE o.User = d.User AND o.Db <> DATABASE());
END$$

-- Runs one statement built from names (GRANT, REVOKE), as the procedures' definer.
CREATE PROCEDURE usp_Permissions_RunStatement(IN Statement TEXT)
BEGIN
  SET @permissionsStatement = Statement;
  PREPARE stmt FROM @permissionsStatement;
  EXECUTE stmt;
  DEALLOCATE PREPARE stmt;
END$$

-- The procedures' definer is given the admin option on every user role's SQL role, so that it
-- may grant and revoke the role whoever created it.
CREATE PROCEDURE usp_Permissions_AdministerRoles()
BEGIN
  INSERT IGNORE INTO mysql.roles_mapping (Host, User, Role, Admin_option)
  SELECT SUBSTRING_INDEX(CURRENT_USER(), '@', -1), SUBSTRING_INDEX(CURRENT_USER(), '@', 1), m.User, 'Y'
  FROM mysql.user m
  WHERE m.is_role = 'Y' AND EXISTS (SELECT 1 FROM UserRole r WHERE r.SQLRoleName = m.User);
  IF ROW_COUNT() > 0 THEN
    FLUSH PRIVILEGES;
  END IF;
END$$

-- Every role membership of the namespace's accounts is revoked.
CREATE PROCEDURE usp_Permissions_ProcessSQLRoleMember_DropAll()
BEGIN
  DECLARE done BOOLEAN DEFAULT FALSE;
  DECLARE memberName, roleName VARCHAR(128);
  DECLARE members CURSOR FOR
    SELECT m.User, m.Role FROM mysql.roles_mapping m
    WHERE m.Host = '%' AND LEFT(m.User, CHAR_LENGTH(fn_AccountPrefix())) = fn_AccountPrefix();
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = TRUE;
  CALL usp_Permissions_AdministerRoles();
  OPEN members;
  drop_members: LOOP
    FETCH members INTO memberName, roleName;
    IF done THEN LEAVE drop_members; END IF;
    CALL usp_Permissions_RunStatement(CONCAT('REVOKE ', QUOTE(roleName), ' FROM ', QUOTE(memberName), '@''%'''));
  END LOOP;
  CLOSE members;
END$$

-- Each active user's account becomes a member of its role's SQL role, its default role.
CREATE PROCEDURE usp_Permissions_ProcessSQLRoleMember_AddAll()
BEGIN
  DECLARE done BOOLEAN DEFAULT FALSE;
  DECLARE accountName, roleName VARCHAR(128);
  DECLARE members CURSOR FOR
    SELECT g.User, r.SQLRoleName
    FROM DBUser u
    JOIN UserRole r ON r.UserRoleID = u.UserRoleID
    JOIN mysql.global_priv g ON g.User = CONCAT(fn_AccountPrefix(), u.UserName) AND g.Host = '%'
    JOIN mysql.user m ON m.User = r.SQLRoleName AND m.is_role = 'Y'
    WHERE u.IsActive;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = TRUE;
  CALL usp_Permissions_AdministerRoles();
  OPEN members;
  add_members: LOOP
    FETCH members INTO accountName, roleName;
    IF done THEN LEAVE add_members; END IF;
    CALL usp_Permissions_RunStatement(CONCAT('GRANT ', QUOTE(roleName), ' TO ', QUOTE(accountName), '@''%'''));
    CALL usp_Permissions_RunStatement(CONCAT('SET DEFAULT ROLE ', QUOTE(roleName), ' FOR ', QUOTE(accountName), '@''%'''));
  END LOOP;
  CLOSE members;
END$$

-- Each user role's SQL role may run this database's procedures; a role no user role names any
-- more loses them.
CREATE PROCEDURE usp_Permissions_ProcessRevokeAndGrant()
BEGIN
  DECLARE done BOOLEAN DEFAULT FALSE;
  DECLARE roleName VARCHAR(128);
  DECLARE isCurrent BOOLEAN;
  DECLARE roles CURSOR FOR
    SELECT m.User, EXISTS (SELECT 1 FROM UserRole r WHERE r.SQLRoleName = m.User)
    FROM mysql.user m
    WHERE m.is_role = 'Y'
      AND (EXISTS (SELECT 1 FROM UserRole r WHERE r.SQLRoleName = m.User)
           OR EXISTS (SELECT 1 FROM mysql.db d WHERE d.User = m.User AND d.Db = DATABASE()));
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = TRUE;
  OPEN roles;
  grant_roles: LOOP
    FETCH roles INTO roleName, isCurrent;
    IF done THEN LEAVE grant_roles; END IF;
    CALL usp_Permissions_RunStatement(CONCAT(IF(isCurrent, 'GRANT EXECUTE ON ', 'REVOKE EXECUTE ON '),
                                             '`', REPLACE(DATABASE(), '`', '``'), '`.* ', IF(isCurrent, 'TO ', 'FROM '), QUOTE(roleName)));
  END LOOP;
  CLOSE roles;
END$$

-- The users whose temporary password waits to be set on their account and e-mailed.
CREATE PROCEDURE usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending()
BEGIN
  SELECT u.DBUserID AS DBUSERID, u.UserName AS COMPOSITEUSERNAME, u.DisplayName AS DISPLAYNAME,
         u.EmailAddress AS EMAILADDRESS, u.TemporaryPassword AS TEMPORARYPASSWORD
  FROM DBUser u
  WHERE u.IsActive AND u.UserStatusID IN (3, 5, 9) AND u.TemporaryPassword IS NOT NULL
  ORDER BY u.UserName;
END$$

-- The temporary password has gone out: the pending e-mail is done (3 Valid, 5 Valid without a
-- password of its own, 9 Locked until the password is changed).
CREATE PROCEDURE usp_Permissions_ProcessDBUser_PasswordResetEmailSent(IN DBUserID INT)
BEGIN
  UPDATE DBUser u SET u.UserStatusID = CASE u.UserStatusID WHEN 3 THEN 7 WHEN 5 THEN 6 WHEN 9 THEN 10 ELSE u.UserStatusID END
  WHERE u.DBUserID = DBUserID;
END$$

DELIMITER ;
