-- MIRELIA database, system area: per-procedure settings, the config row, the error log and the
-- server's date and time. Loaded by load.sh into the database it has just created.

-- A computed flag comes back as TINYINT(1) (a bit to the SQL Server stand-in) only through a
-- function returning BOOLEAN; a bare comparison would come back as INT.
CREATE FUNCTION fn_Bit(Value INT) RETURNS BOOLEAN DETERMINISTIC RETURN Value <> 0;

-- A count comes back as BIGINT (a bigint to the SQL Server stand-in); the counts the silos read as
-- Integer? come back as INT through a function returning INT, as fn_Bit does for flags.
CREATE FUNCTION fn_Int(Value BIGINT) RETURNS INT DETERMINISTIC RETURN Value;

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE DBProcData (
  ProcID          INT          NOT NULL PRIMARY KEY,
  ProcName        VARCHAR(128) NOT NULL,
  QueryTimeout    INT          NULL,
  CacheExpiryMins INT          NULL,
  MaxRows         INT          NULL
);

CREATE TABLE Config (
  ConfigID                 INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ApplicationTitle         VARCHAR(100) NULL,
  CompanyEmailAddress      VARCHAR(255) NULL,
  CompanyFooterText        VARCHAR(500) NULL,
  CurrentDateTime          DATETIME     NULL,
  DefaultAzureLevelName    VARCHAR(50)  NULL,
  ElevatedAzureLevelName   VARCHAR(50)  NULL,
  IsLiveDatabase           BOOLEAN      NOT NULL DEFAULT FALSE,
  IsLiveServer             BOOLEAN      NOT NULL DEFAULT FALSE,
  IsDeploymentInProgress   BOOLEAN      NOT NULL DEFAULT FALSE,
  OrderNumberPrefix        VARCHAR(10)  NULL,
  QuotePriceDetailsText    TEXT         NULL,
  QuoteResponsibilityText  TEXT         NULL,
  QuoteServiceExchangeText TEXT         NULL,
  ReportAddressText        TEXT         NULL,
  ReportContactText        TEXT         NULL,
  ReportFileFolder         VARCHAR(500) NULL,
  TestEmailAddress         VARCHAR(255) NULL,
  -- Application namespace: app users log in as the MariaDB account {AppNamespace}_{UserName}.
  AppNamespace             VARCHAR(50)  NULL
);

CREATE TABLE ErrorLog (
  ErrorLogID       INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ErrorDateTime    DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP,
  LoginName        VARCHAR(128) NULL,
  EventName        VARCHAR(255) NULL,
  ErrorTypeID      INT          NULL,
  UserErrorMessage TEXT         NULL,
  ErrorMessage     TEXT         NULL,
  Details          TEXT         NULL,
  ExceptionText    TEXT         NULL,
  ErrorNumber      INT          NULL,
  RowCount         INT          NULL,
  ExecutionTime    INT          NULL,
  ParameterText    TEXT         NULL,
  WebUserName      VARCHAR(128) NULL,
  MachineName      VARCHAR(128) NULL,
  ProcessID        INT          NULL
);

-- Seed rows -----------------------------------------------------------------------------------

INSERT INTO Config (ApplicationTitle, OrderNumberPrefix, DefaultAzureLevelName, ElevatedAzureLevelName, IsLiveDatabase, IsLiveServer)
VALUES ('MIRELIA', 'M', 'S0', 'S2', FALSE, FALSE);

-- One row per procedure of Enums.DBProcData: query timeout (s), cache expiry (min), maximum rows.
INSERT INTO DBProcData (ProcID, ProcName, QueryTimeout, CacheExpiryMins, MaxRows) VALUES
(2127, 'usp_DeleteContact',                                       30, NULL, NULL),
(2128, 'usp_GetContact',                                          30, 900, NULL),
(2130, 'usp_SaveContact',                                         30, NULL, NULL),
(2133, 'usp_Permissions_SaveDBUser',                              30, NULL, NULL),
(2134, 'usp_GetMachine',                                          30, 900, NULL),
(2136, 'usp_SaveMachine',                                         30, NULL, NULL),
(2139, 'usp_DeleteIssue',                                         30, NULL, NULL),
(2142, 'usp_GetIssue',                                            30, 900, NULL),
(2144, 'usp_SaveIssue',                                           30, NULL, NULL),
(2147, 'usp_GetJob',                                              30, 900, NULL),
(2149, 'usp_SaveJob',                                             30, NULL, NULL),
(2151, 'usp_GetContactLog_ActionList',                            30, 900, NULL),
(2152, 'usp_Permissions_GetDBUserRole',                           30, 900, NULL),
(2153, 'usp_Permissions_SaveDBUserRoleSecurity',                  30, NULL, NULL),
(2155, 'usp_ProcessMachine_Transfer',                             30, NULL, NULL),
(2156, 'usp_GetActionPriority',                                   30, 900, NULL),
(2158, 'usp_Permissions_GetDBMenuSection',                        30, 900, NULL),
(2159, 'usp_GetSalesOrderLine',                                   30, 900, NULL),
(2161, 'usp_Permissions_GetDBUserRoleSecurity',                   30, 900, NULL),
(2162, 'usp_DeleteSalesOrderLine',                                30, NULL, NULL),
(2163, 'usp_GetMachineInstallationDetails',                       30, 900, NULL),
(2164, 'usp_SaveSalesOrderLine',                                  30, NULL, NULL),
(2166, 'usp_Permissions_GetDBUser',                               30, 900, NULL),
(2168, 'usp_GetSalesOrder',                                       30, 900, NULL),
(2169, 'usp_SaveSalesOrder',                                      30, NULL, NULL),
(2171, 'usp_Permissions_GetDBSecurityGroup',                      30, 900, NULL),
(2173, 'usp_Permissions_GetDBUserPermission',                     30, 900, NULL),
(2176, 'usp_DeleteMachineRange',                                  30, NULL, NULL),
(2177, 'usp_Permissions_GetPermissions',                          30, 900, NULL),
(2178, 'usp_GetOrderType',                                        30, 900, NULL),
(2179, 'usp_GetMachineRange',                                     30, 900, NULL),
(2181, 'usp_SaveMachineRange',                                    30, NULL, NULL),
(2183, 'usp_DeleteMachineModel',                                  30, NULL, NULL),
(2184, 'usp_GetOrderStatus',                                      30, 900, NULL),
(2185, 'usp_GetMachineModel',                                     30, 900, NULL),
(2187, 'usp_SaveMachineModel',                                    30, NULL, NULL),
(2190, 'usp_DeleteMachineControlSystem',                          30, NULL, NULL),
(2191, 'usp_ProcessJob_ReOpen',                                   30, NULL, NULL),
(2193, 'usp_GetMachineControlSystem',                             30, 900, NULL),
(2195, 'usp_SaveMachineControlSystem',                            30, NULL, NULL),
(2199, 'usp_GetPMActionType',                                     30, 900, NULL),
(2205, 'usp_GetPMSection',                                        30, 900, NULL),
(2207, 'usp_DeleteJobCheckList',                                  30, NULL, NULL),
(2209, 'usp_SaveJobCheckList',                                    30, NULL, NULL),
(2212, 'usp_GetJobStatus',                                        30, 900, NULL),
(2218, 'usp_DeleteAdditionalDemoItem',                            30, NULL, NULL),
(2220, 'usp_GetTitle',                                            30, 900, NULL),
(2221, 'usp_ProcessSalesOrder_CalcTotals',                        30, NULL, NULL),
(2222, 'usp_GetAdditionalDemoItem',                               30, 900, NULL),
(2224, 'usp_SaveTitle',                                           30, NULL, NULL),
(2226, 'usp_SaveAdditionalDemoItem',                              30, NULL, NULL),
(2228, 'usp_DeleteTitle',                                         30, NULL, NULL),
(2230, 'usp_GetIssueAction',                                      30, 900, NULL),
(2231, 'usp_GetIssueStatus',                                      30, 900, NULL),
(2233, 'usp_SaveIssueAction',                                     30, NULL, NULL),
(2235, 'usp_DeleteIssueAction',                                   30, NULL, NULL),
(2236, 'usp_System_GetConfig',                                    30, 900, NULL),
(2239, 'usp_System_GetTrafficLight',                              30, 900, NULL),
(2242, 'usp_System_GetDayOfWeek',                                 30, 900, NULL),
(2247, 'usp_System_GetSysDateTime',                               30, 1, NULL),
(2248, 'usp_GetJobType',                                          30, 900, NULL),
(2253, 'usp_System_GetSysDate',                                   30, 1, NULL),
(2257, 'usp_System_SaveConfig',                                   30, NULL, NULL),
(2262, 'usp_Permissions_ProcessSQLRoleMember_AddAll',             30, NULL, NULL),
(2265, 'usp_GetTimesheetSummary',                                 30, 900, NULL),
(2268, 'usp_ProcessJob_Close',                                    30, NULL, NULL),
(2270, 'usp_Permissions_ProcessSQLRoleMember_DropAll',            30, NULL, NULL),
(2272, 'usp_Permissions_ProcessSQLRoleAll',                       30, NULL, NULL),
(2273, 'usp_DeleteJobOperator',                                   30, NULL, NULL),
(2275, 'usp_GetJobOperator',                                      30, 900, NULL),
(2277, 'usp_SaveJobOperator',                                     30, NULL, NULL),
(2280, 'usp_System_GetCurrentVersion',                            30, 900, NULL),
(2283, 'usp_GetEngineer',                                         30, 900, NULL),
(2284, 'usp_GetJob_FullDetails',                                  30, 900, NULL),
(2285, 'usp_System_GetServerEdition',                             30, 900, NULL),
(2288, 'usp_DeleteTimesheet',                                     30, NULL, NULL),
(2289, 'usp_GetTimesheet',                                        30, 900, NULL),
(2290, 'usp_SaveTimesheet',                                       30, NULL, NULL),
(2291, 'usp_DeletePart',                                          30, NULL, NULL),
(2292, 'usp_GetPart',                                             30, 900, NULL),
(2293, 'usp_SavePart',                                            30, NULL, NULL),
(2294, 'usp_DeleteJobEngineer',                                   30, NULL, NULL),
(2296, 'usp_GetJobEngineer',                                      30, 900, NULL),
(2298, 'usp_SaveJobEngineer',                                     30, NULL, NULL),
(2299, 'usp_SaveMachineInstallation',                             30, NULL, NULL),
(2300, 'usp_DeleteClient',                                        30, NULL, NULL),
(2301, 'usp_GetClient',                                           30, 900, NULL),
(2302, 'usp_SaveClient',                                          30, NULL, NULL),
(2304, 'usp_GetMachineIssue',                                     30, 900, NULL),
(2305, 'usp_ProcessIssue_Close',                                  30, NULL, NULL),
(2306, 'usp_ProcessIssue_ReOpen',                                 30, NULL, NULL),
(2308, 'usp_GetJobPMService_Details',                             30, 900, NULL),
(2309, 'usp_GetAddress',                                          30, 900, NULL),
(2310, 'usp_SaveAddress',                                         30, NULL, NULL),
(2311, 'usp_ProcessSalesOrder_ReOpen',                            30, NULL, NULL),
(2312, 'usp_DeleteDeliveryOption',                                30, NULL, NULL),
(2313, 'usp_ProcessSalesOrder_Confirm',                           30, NULL, NULL),
(2314, 'usp_GetDeliveryOption',                                   30, 900, NULL),
(2315, 'usp_SaveDeliveryOption',                                  30, NULL, NULL),
(2316, 'usp_ProcessSalesOrder_Requisition',                       30, NULL, NULL),
(2317, 'usp_DeleteRegion',                                        30, NULL, NULL),
(2318, 'usp_ProcessSalesOrder_Cancel',                            30, NULL, NULL),
(2319, 'usp_ProcessSalesOrder_Quotation',                         30, NULL, NULL),
(2320, 'usp_GetRegion',                                           30, 900, NULL),
(2321, 'usp_DeleteContactLog',                                    30, NULL, NULL),
(2322, 'usp_SaveRegion',                                          30, NULL, NULL),
(2325, 'usp_GetContactLog',                                       30, 900, NULL),
(2326, 'usp_Permissions_DeleteDBUserRole',                        30, NULL, NULL),
(2328, 'usp_ProcessJob_IssueReport',                              30, NULL, NULL),
(2329, 'usp_GetTimesheetList',                                    30, 900, NULL),
(2330, 'usp_GetSupplier',                                         30, 900, NULL),
(2331, 'usp_Permissions_GetPermissionType',                       30, 900, NULL),
(2332, 'usp_ProcessJobChecklist_Update',                          30, NULL, NULL),
(2333, 'usp_DeleteSupplier',                                      30, NULL, NULL),
(2334, 'usp_Permissions_DeleteDBUser',                            30, NULL, NULL),
(2335, 'usp_ProcessPMAction_Update',                              30, NULL, NULL),
(2336, 'usp_SaveSupplier',                                        30, NULL, NULL),
(2337, 'usp_Permissions_SaveDBUserRole',                          30, NULL, NULL),
(3547, 'usp_System_GetDBScheduleJob',                             30, 900, NULL),
(3548, 'usp_System_GetDBScheduleJob_TaskList',                    30, 900, NULL),
(3549, 'usp_System_GetHourOfDay',                                 30, 1, NULL),
(3550, 'usp_System_SaveEventLog',                                 30, NULL, NULL),
(3551, 'usp_System_ProcessEventLog_Complete',                     30, NULL, NULL),
(3552, 'usp_System_GetEventLog',                                  30, 900, NULL),
(3554, 'usp_Admin_ProcessRefreshViews',                           30, NULL, NULL),
(3555, 'usp_Admin_ProcessRefreshIndexes',                         30, NULL, NULL),
(4062, 'usp_System_SaveCurrentVersion',                           30, NULL, NULL),
(4127, 'usp_System_SaveErrorLog',                                 30, NULL, NULL),
(4128, 'usp_System_GetErrorLog',                                  30, 900, 1000),
(10080, 'usp_System_GetErrorType',                                 30, 900, NULL),
(10371, 'usp_System_GetDBScheduleJobTable',                        30, 900, NULL),
(10372, 'usp_System_GetDBSchedule',                                30, 900, NULL),
(10373, 'usp_System_GetEventStatus',                               30, 900, NULL),
(10446, 'usp_ProcessAddress_DeleteOrphans',                        30, NULL, NULL),
(10451, 'usp_GetClient_Search',                                    30, 900, 1000),
(10452, 'usp_GetSupplier_Search',                                  30, 900, 1000),
(10502, 'usp_GetPart_Search',                                      30, 900, 1000),
(10599, 'usp_GetActionFilter',                                     30, 900, NULL),
(10757, 'usp_ProcessMachineRange_MergeDuplicate',                  30, NULL, NULL),
(10758, 'usp_ProcessMachineControlSystem_MergeDuplicate',          30, NULL, NULL),
(10759, 'usp_ProcessMachineModel_MergeDuplicate',                  30, NULL, NULL),
(10760, 'usp_Admin_ProcessDatabaseBackup',                         30, NULL, NULL),
(10856, 'usp_System_ProcessDBSchedule_Immediate',                  30, NULL, NULL),
(10886, 'usp_System_GetRemoteServer',                              30, 900, NULL),
(10887, 'usp_System_GetRemoteServerType',                          30, 900, NULL),
(10888, 'usp_System_SaveRemoteServer',                             30, NULL, NULL),
(10889, 'usp_System_DeleteRemoteServer',                           30, NULL, NULL),
(12241, 'usp_System_ProcessDBScheduleJob_Reset',                   30, NULL, NULL),
(13310, 'usp_GetJobIssueAction_Details',                           30, 900, NULL),
(13926, 'usp_System_ProcessConfig_SetIsDeploymentInProgress',      30, NULL, NULL),
(13927, 'usp_System_ProcessConfig_ReSetIsDeploymentInProgress',    30, NULL, NULL),
(13928, 'usp_System_GetConfig_Deployment',                         30, 900, NULL),
(13947, 'usp_GetContactLog_ActionCount',                           30, 900, NULL),
(14420, 'usp_Permissions_ProcessConfig_ClearSecurityRefresh',      30, NULL, NULL),
(14523, 'usp_Permissions_ProcessRevokeAndGrant',                   30, NULL, NULL),
(14834, 'usp_System_ProcessErrorLog_Retry',                        30, NULL, NULL),
(14963, 'usp_GetSaleType_BySalesOrder',                            30, 900, NULL),
(14964, 'usp_System_GetDBScheduler',                               30, 900, NULL),
(14965, 'usp_System_ProcessEventLog_AutoComplete',                 30, NULL, NULL),
(15111, 'usp_GetClient_SimpleList',                                30, 900, NULL),
(15117, 'usp_GetContact_SimpleList',                               30, 900, NULL),
(15118, 'usp_GetJob_SimpleList',                                   30, 900, NULL),
(15132, 'usp_GetIssue_SimpleList',                                 30, 900, NULL),
(15133, 'usp_GetSalesOrder_List',                                  30, 900, 1000),
(15134, 'usp_GetMachine_SimpleList',                               30, 900, NULL),
(15135, 'usp_GetSupplier_SimpleList',                              30, 900, NULL),
(15136, 'usp_GetIssue_List',                                       30, 900, 1000),
(15137, 'usp_GetClient_List',                                      30, 900, 1000),
(15138, 'usp_GetJob_List',                                         30, 900, 1000),
(15139, 'usp_GetMachine_List',                                     30, 900, 1000),
(15140, 'usp_GetSalesOrderLine_List',                              30, 900, 1000),
(15141, 'usp_GetSupplier_List',                                    30, 900, 1000),
(15142, 'usp_GetIssueAction_List',                                 30, 900, 1000),
(15143, 'usp_GetSalesOrderLine_GridList',                          30, 900, NULL),
(15507, 'usp_System_SaveEventLog_Notes',                           30, NULL, NULL),
(15514, 'usp_SaveContactLog_Client',                               30, NULL, NULL),
(15515, 'usp_SaveContactLog_Supplier',                             30, NULL, NULL),
(15523, 'usp_System_GetEventLog_List',                             30, 900, 1000),
(15564, 'usp_System_ProcessDBSchedule_Cancel',                     30, NULL, NULL),
(15684, 'usp_ProcessJob_Complete',                                 30, NULL, NULL),
(15720, 'usp_System_GetDBScheduler_List',                          30, 900, 1000),
(15860, 'usp_GetSalesOrderLine_SparePartList',                     30, 900, NULL),
(15861, 'usp_GetSalesOrderLine_AncillaryList',                     30, 900, NULL),
(15882, 'usp_GetJobCheckList',                                     30, 900, NULL),
(15883, 'usp_GetSalesOrderLine_Machine',                           30, 900, NULL),
(15884, 'usp_GetPart_List',                                        30, 900, 1000),
(16576, 'usp_Permissions_SaveDBUser_Options',                      30, NULL, NULL),
(17113, 'usp_Permissions_GetDBUser_ByUserName',                    30, 900, NULL),
(17114, 'usp_Permissions_GetDBUser_List',                          30, 900, 1000),
(17300, 'usp_Admin_ProcessDropAllFunctions',                       30, NULL, NULL),
(17439, 'usp_Permissions_GetDBUserRoleSecurity_List',              30, 900, 1000),
(18031, 'usp_Permissions_GetDBUserRoleSecurity_IsFullAccess',      30, 900, NULL),
(18194, 'usp_Permissions_GetDBUser_ForcedLogOut',                  30, 0, NULL),
(18198, 'usp_Permissions_ProcessDBUser_CheckPassword',             30, NULL, NULL),
(18199, 'usp_Permissions_ProcessDBUser_ForcedLogOutDateTime',      30, NULL, NULL),
(18202, 'usp_Permissions_ProcessDBUser_PasswordResetEmailSent',    30, NULL, NULL),
(18205, 'usp_Permissions_ProcessDBUser_SqlLoginAgentPassword',     30, NULL, NULL),
(18208, 'usp_Permissions_ProcessDBUserRoleSecurity_Refresh',       30, NULL, NULL),
(18209, 'usp_Permissions_SaveDBUserPassword',                      30, NULL, NULL),
(18443, 'usp_Permissions_GetPermissions_Web',                      30, 900, NULL),
(18562, 'usp_System_GetDBProcData',                                30, 900, NULL),
(18626, 'usp_System_DeleteDBWebCacheExpiry',                       30, NULL, NULL),
(18627, 'usp_System_GetDBWebCacheExpiry',                          30, 900, NULL),
(18628, 'usp_System_SaveDBWebCacheExpiry',                         30, NULL, NULL),
(18710, 'usp_Permissions_GetUnauthorisedSession',                  30, 900, NULL),
(18978, 'usp_GetJobEngineer_List',                                 30, 900, 1000),
(19001, 'usp_System_GetLocalDateTime',                             30, 1, NULL),
(19331, 'usp_Permissions_GetLoginSession',                         30, 0, NULL),
(19793, 'usp_ProcessConfig_IsWebsiteActionNotification',           30, NULL, NULL),
(20114, 'usp_System_GetEventLog_DeploymentList',                   30, 900, NULL),
(20115, 'usp_System_ProcessErrorLog_Overnight',                    30, NULL, NULL),
(20116, 'usp_System_ProcessEventLog_Overnight',                    30, NULL, NULL),
(20117, 'usp_System_ProcessLoginSession_Overnight',                30, NULL, NULL),
(20221, 'usp_System_ProcessOvernight',                             30, NULL, NULL),
(20279, 'usp_ProcessAddress_Copy',                                 30, NULL, NULL),
(20871, 'usp_System_GetConfig_WebStatus',                          30, 900, NULL),
(20883, 'usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime', 30, NULL, NULL),
(20999, 'usp_Permissions_GetSQLUser_Invalid',                      30, 900, NULL),
(21000, 'usp_Permissions_GetSQLUser_Missing',                      30, 900, NULL),
(21001, 'usp_Permissions_GetSQLRole_Invalid',                      30, 900, NULL),
(21137, 'usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending', 30, 900, NULL),
(21138, 'usp_Permissions_GetDBUser_IsTwoFactorEmailPending',       30, 900, NULL),
(21139, 'usp_Permissions_GetDBUser_IsVerifyEmailPending',          30, 900, NULL),
(21140, 'usp_Permissions_GetDBUser_SimpleList',                    30, 900, NULL),
(21141, 'usp_Permissions_GetDBUser_SQLServerList',                 30, 900, NULL),
(21142, 'usp_Permissions_ProcessDBUser_DeleteIsNotVerified',       30, NULL, NULL),
(21143, 'usp_Permissions_ProcessDBUser_PasswordResetRequest',      30, NULL, NULL),
(21144, 'usp_Permissions_ProcessDBUser_PasswordResetRequestAll',   30, NULL, NULL),
(21145, 'usp_Permissions_ProcessDBUser_TwoFactorEmailSent',        30, NULL, NULL),
(21146, 'usp_Permissions_ProcessDBUser_TwoFactorRequest',          30, NULL, NULL),
(21147, 'usp_Permissions_ProcessDBUser_Unauthorised',              30, NULL, NULL),
(21148, 'usp_Permissions_ProcessDBUser_ValidateCode',              30, NULL, NULL),
(21149, 'usp_Permissions_ProcessDBUser_Verified',                  30, NULL, NULL),
(21150, 'usp_Permissions_ProcessDBUser_VerifyEmailSent',           30, NULL, NULL),
(21151, 'usp_Permissions_ProcessDBUser_VerifyRequest',             30, NULL, NULL),
(21152, 'usp_Permissions_ProcessLogin',                            30, NULL, NULL),
(21153, 'usp_ProcessConfig_IsSecurityRefresh',                     30, NULL, NULL),
(21154, 'usp_System_ProcessDBUser_ClearPasswordReset',             30, NULL, NULL),
(21313, 'usp_System_GetWebsiteAction',                             30, 900, NULL),
(21365, 'usp_Permissions_ProcessDBUserPassword_IsCurrent',         30, NULL, NULL),
(21493, 'usp_System_GetConfig_SMSAlertRecipientList',              30, 900, NULL),
(21494, 'usp_System_GetErrorLog_SQLTimeoutAlertText',              30, 900, NULL),
(21495, 'usp_System_GetErrorLog_SQLTimeoutList',                   30, 900, NULL),
(21568, 'usp_System_GetConfig_UpdateScript',                       30, 900, NULL),
(21569, 'usp_System_GetRemoteServer_UpdateScript',                 30, 900, NULL);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

CREATE PROCEDURE usp_System_GetDBProcData(IN ProcID INT)
BEGIN
  SELECT d.ProcID AS PROCID, d.ProcName AS PROCNAME, d.QueryTimeout AS QUERYTIMEOUT,
         d.CacheExpiryMins AS CACHEEXPIRYMINS, d.MaxRows AS MAXROWS
  FROM DBProcData d
  WHERE ProcID IS NULL OR d.ProcID = ProcID
  ORDER BY d.ProcID;
END$$

CREATE PROCEDURE usp_System_GetConfig(IN ConfigID INT)
BEGIN
  SELECT c.ConfigID AS CONFIGID, c.ApplicationTitle AS APPLICATIONTITLE, c.CompanyEmailAddress AS COMPANYEMAILADDRESS,
         c.CompanyFooterText AS COMPANYFOOTERTEXT, c.CurrentDateTime AS CURRENTDATETIME,
         c.DefaultAzureLevelName AS DEFAULTAZURELEVELNAME, c.ElevatedAzureLevelName AS ELEVATEDAZURELEVELNAME,
         c.IsLiveDatabase AS ISLIVEDATABASE, c.IsLiveServer AS ISLIVESERVER, c.OrderNumberPrefix AS ORDERNUMBERPREFIX,
         c.QuotePriceDetailsText AS QUOTEPRICEDETAILSTEXT, c.QuoteResponsibilityText AS QUOTERESPONSIBILITYTEXT,
         c.QuoteServiceExchangeText AS QUOTESERVICEEXCHANGETEXT, c.ReportAddressText AS REPORTADDRESSTEXT,
         c.ReportContactText AS REPORTCONTACTTEXT, c.ReportFileFolder AS REPORTFILEFOLDER,
         c.TestEmailAddress AS TESTEMAILADDRESS
  FROM Config c
  WHERE ConfigID IS NULL OR c.ConfigID = ConfigID;
END$$

CREATE PROCEDURE usp_System_SaveConfig(IN ApplicationTitle VARCHAR(100), IN CompanyEmailAddress VARCHAR(255),
  IN CompanyFooterText VARCHAR(500), INOUT ConfigID INT, IN CurrentDateTime DATETIME, IN OrderNumberPrefix VARCHAR(10),
  IN QuotePriceDetailsText TEXT, IN QuoteResponsibilityText TEXT, IN QuoteServiceExchangeText TEXT,
  IN ReportFileFolder VARCHAR(500), IN TestEmailAddress VARCHAR(255), IN ReportAddressText TEXT, IN ReportContactText TEXT)
BEGIN
  IF NULLIF(TRIM(ApplicationTitle), '') IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter the Application Title.';
  END IF;
  IF ConfigID IS NULL THEN
    SET ConfigID = (SELECT MIN(c.ConfigID) FROM Config c);
  END IF;
  UPDATE Config c
  SET c.ApplicationTitle = ApplicationTitle, c.CompanyEmailAddress = CompanyEmailAddress,
      c.CompanyFooterText = CompanyFooterText, c.CurrentDateTime = CurrentDateTime,
      c.OrderNumberPrefix = OrderNumberPrefix, c.QuotePriceDetailsText = QuotePriceDetailsText,
      c.QuoteResponsibilityText = QuoteResponsibilityText, c.QuoteServiceExchangeText = QuoteServiceExchangeText,
      c.ReportFileFolder = ReportFileFolder, c.TestEmailAddress = TestEmailAddress,
      c.ReportAddressText = ReportAddressText, c.ReportContactText = ReportContactText
  WHERE c.ConfigID = ConfigID;
END$$

-- What GeneralHelpers.LogError writes (errors, and ErrorTypeID 2 performance rows).
CREATE PROCEDURE usp_System_SaveErrorLog(INOUT ErrorLogID INT, IN EventName VARCHAR(255), IN ErrorTypeID INT,
  IN UserErrorMessage TEXT, IN ErrorMessage TEXT, IN Details TEXT, IN ExceptionText TEXT, IN ErrorNumber INT,
  IN RowCount INT, IN ExecutionTime INT, IN ParameterText TEXT, IN WebUserName VARCHAR(128),
  IN MachineName VARCHAR(128), IN ProcessID INT)
BEGIN
  INSERT INTO ErrorLog (LoginName, EventName, ErrorTypeID, UserErrorMessage, ErrorMessage, Details, ExceptionText,
                        ErrorNumber, RowCount, ExecutionTime, ParameterText, WebUserName, MachineName, ProcessID)
  VALUES (SUBSTRING_INDEX(USER(), '@', 1), EventName, ErrorTypeID, UserErrorMessage, ErrorMessage, Details, ExceptionText,
          ErrorNumber, RowCount, ExecutionTime, ParameterText, WebUserName, MachineName, ProcessID);
  SET ErrorLogID = LAST_INSERT_ID();
END$$

CREATE PROCEDURE usp_System_GetLocalDateTime()
BEGIN
  SELECT CAST(NOW() AS DATETIME) AS LOCALDATETIME;
END$$

CREATE PROCEDURE usp_System_GetSysDate()
BEGIN
  SELECT CURDATE() AS SYSDATE;
END$$

CREATE PROCEDURE usp_System_GetSysDateTime()
BEGIN
  SELECT CAST(NOW() AS DATETIME) AS SYSDATETIME;
END$$

DELIMITER ;
