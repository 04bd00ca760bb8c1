' Names the integer codes for databases, stored procedures, menu sections, schedule jobs, users,
' errors, events and business records, all in one public module, so each enum can be used without
' a module qualifier wherever the Constants namespace is imported. Every member has an explicit
' value, and many sequences have gaps, so a value's meaning comes from its number and not from its
' position in the list. No enum here defines 0, so a field of any of these types left at its
' default holds an unnamed value. Several enums are related only by shared member names, never by
' matching numbers.
Namespace Constants
''' <summary>Enumeration of constant values.</summary>
Public Module Enums
#Region "Stored Procedures Enums"
    ''' <summary>Enumeration of MIRELIA Databases.</summary>
    Public Enum DBDatabase
        ''' <summary>
        ''' The values are far apart (18, 42, 63, 64, 206), so casting any other Integer, such as
        ''' 19, to DBDatabase gives a value with no name instead of an error; Enum.IsDefined tells
        ''' the two cases apart.
        ''' </summary>
        MIRELIA_SERVER4SQL2019_MIRELIADEV = 18
        MIRELIA_SERVER4SQL2019_MIRELIATEST = 42
        MIRELIA_19216812SQL2017_MIRELIA = 63
        MIRELIA_SERVER4SQL2019_MIRELIALIVEBACKUP = 64
        MIRELIA_SERVER4SQL2019_MIRELIAQA = 206
    End Enum

    ''' <summary>Enumeration of MIRELIA Permission Types.</summary>
    Public Enum DBPermissionType
        FullAccess = 1
        ''' <summary>
        ''' ReadOnly is a Visual Basic keyword, so the brackets are needed to use it as a member
        ''' name; after a dot, callers can still write DBPermissionType.ReadOnly.
        ''' </summary>
        [ReadOnly] = 2
        AccessDenied = 3
    End Enum

    ''' <summary>Enumeration of MIRELIA Procedure Data.</summary>
    ''' <remarks>Active Procedures Only.</remarks>
    Public Enum DBProcData
        ''' <summary>
        ''' Each member name is the stored procedure's name, so ToString on a value returns that
        ''' text, for example "usp_GetContact" for 2128; renaming a member changes that text while
        ''' the number stays the same. The members are listed in ascending order of value, from 2127
        ''' to 21569, with wide gaps.
        ''' </summary>
        usp_DeleteContact = 2127
        usp_GetContact = 2128
        usp_SaveContact = 2130
        usp_Permissions_SaveDBUser = 2133
        usp_GetMachine = 2134
        usp_SaveMachine = 2136
        usp_DeleteIssue = 2139
        usp_GetIssue = 2142
        usp_SaveIssue = 2144
        usp_GetJob = 2147
        usp_SaveJob = 2149
        usp_GetContactLog_ActionList = 2151
        usp_Permissions_GetDBUserRole = 2152
        usp_Permissions_SaveDBUserRoleSecurity = 2153
        usp_ProcessMachine_Transfer = 2155
        usp_GetActionPriority = 2156
        usp_Permissions_GetDBMenuSection = 2158
        usp_GetSalesOrderLine = 2159
        usp_Permissions_GetDBUserRoleSecurity = 2161
        usp_DeleteSalesOrderLine = 2162
        usp_GetMachineInstallationDetails = 2163
        usp_SaveSalesOrderLine = 2164
        usp_Permissions_GetDBUser = 2166
        usp_GetSalesOrder = 2168
        usp_SaveSalesOrder = 2169
        usp_Permissions_GetDBSecurityGroup = 2171
        usp_Permissions_GetDBUserPermission = 2173
        usp_DeleteMachineRange = 2176
        usp_Permissions_GetPermissions = 2177
        usp_GetOrderType = 2178
        usp_GetMachineRange = 2179
        usp_SaveMachineRange = 2181
        usp_DeleteMachineModel = 2183
        usp_GetOrderStatus = 2184
        usp_GetMachineModel = 2185
        usp_SaveMachineModel = 2187
        usp_DeleteMachineControlSystem = 2190
        usp_ProcessJob_ReOpen = 2191
        usp_GetMachineControlSystem = 2193
        usp_SaveMachineControlSystem = 2195
        usp_GetPMActionType = 2199
        usp_GetPMSection = 2205
        usp_DeleteJobCheckList = 2207
        usp_SaveJobCheckList = 2209
        usp_GetJobStatus = 2212
        usp_DeleteAdditionalDemoItem = 2218
        usp_GetTitle = 2220
        usp_ProcessSalesOrder_CalcTotals = 2221
        usp_GetAdditionalDemoItem = 2222
        usp_SaveTitle = 2224
        usp_SaveAdditionalDemoItem = 2226
        usp_DeleteTitle = 2228
        usp_GetIssueAction = 2230
        usp_GetIssueStatus = 2231
        usp_SaveIssueAction = 2233
        usp_DeleteIssueAction = 2235
        usp_System_GetConfig = 2236
        usp_System_GetTrafficLight = 2239
        usp_System_GetDayOfWeek = 2242
        usp_System_GetSysDateTime = 2247
        usp_GetJobType = 2248
        usp_System_GetSysDate = 2253
        usp_System_SaveConfig = 2257
        usp_Permissions_ProcessSQLRoleMember_AddAll = 2262
        usp_GetTimesheetSummary = 2265
        usp_ProcessJob_Close = 2268
        usp_Permissions_ProcessSQLRoleMember_DropAll = 2270
        usp_Permissions_ProcessSQLRoleAll = 2272
        usp_DeleteJobOperator = 2273
        usp_GetJobOperator = 2275
        usp_SaveJobOperator = 2277
        usp_System_GetCurrentVersion = 2280
        usp_GetEngineer = 2283
        usp_GetJob_FullDetails = 2284
        usp_System_GetServerEdition = 2285
        usp_DeleteTimesheet = 2288
        usp_GetTimesheet = 2289
        usp_SaveTimesheet = 2290
        usp_DeletePart = 2291
        usp_GetPart = 2292
        usp_SavePart = 2293
        usp_DeleteJobEngineer = 2294
        usp_GetJobEngineer = 2296
        usp_SaveJobEngineer = 2298
        usp_SaveMachineInstallation = 2299
        usp_DeleteClient = 2300
        usp_GetClient = 2301
        usp_SaveClient = 2302
        usp_GetMachineIssue = 2304
        usp_ProcessIssue_Close = 2305
        usp_ProcessIssue_ReOpen = 2306
        usp_GetJobPMService_Details = 2308
        usp_GetAddress = 2309
        usp_SaveAddress = 2310
        usp_ProcessSalesOrder_ReOpen = 2311
        usp_DeleteDeliveryOption = 2312
        usp_ProcessSalesOrder_Confirm = 2313
        usp_GetDeliveryOption = 2314
        usp_SaveDeliveryOption = 2315
        usp_ProcessSalesOrder_Requisition = 2316
        usp_DeleteRegion = 2317
        usp_ProcessSalesOrder_Cancel = 2318
        usp_ProcessSalesOrder_Quotation = 2319
        usp_GetRegion = 2320
        usp_DeleteContactLog = 2321
        usp_SaveRegion = 2322
        usp_GetContactLog = 2325
        usp_Permissions_DeleteDBUserRole = 2326
        usp_ProcessJob_IssueReport = 2328
        usp_GetTimesheetList = 2329
        usp_GetSupplier = 2330
        usp_Permissions_GetPermissionType = 2331
        usp_ProcessJobChecklist_Update = 2332
        usp_DeleteSupplier = 2333
        usp_Permissions_DeleteDBUser = 2334
        usp_ProcessPMAction_Update = 2335
        usp_SaveSupplier = 2336
        usp_Permissions_SaveDBUserRole = 2337
        ''' <summary>
        ''' The numbering jumps here from 2337 to 3547 and later reaches five digits. A new member
        ''' needs its own explicit value, because an implicit one would be the previous value plus
        ''' one (2338 after usp_Permissions_SaveDBUserRole), which gets its meaning from nothing but
        ''' its position.
        ''' </summary>
        usp_System_GetDBScheduleJob = 3547
        usp_System_GetDBScheduleJob_TaskList = 3548
        usp_System_GetHourOfDay = 3549
        usp_System_SaveEventLog = 3550
        usp_System_ProcessEventLog_Complete = 3551
        usp_System_GetEventLog = 3552
        usp_Admin_ProcessRefreshViews = 3554
        usp_Admin_ProcessRefreshIndexes = 3555
        usp_System_SaveCurrentVersion = 4062
        usp_System_SaveErrorLog = 4127
        usp_System_GetErrorLog = 4128
        usp_System_GetErrorType = 10080
        usp_System_GetDBScheduleJobTable = 10371
        usp_System_GetDBSchedule = 10372
        usp_System_GetEventStatus = 10373
        usp_ProcessAddress_DeleteOrphans = 10446
        usp_GetClient_Search = 10451
        usp_GetSupplier_Search = 10452
        usp_GetPart_Search = 10502
        usp_GetActionFilter = 10599
        usp_ProcessMachineRange_MergeDuplicate = 10757
        usp_ProcessMachineControlSystem_MergeDuplicate = 10758
        usp_ProcessMachineModel_MergeDuplicate = 10759
        usp_Admin_ProcessDatabaseBackup = 10760
        usp_System_ProcessDBSchedule_Immediate = 10856
        usp_System_GetRemoteServer = 10886
        usp_System_GetRemoteServerType = 10887
        usp_System_SaveRemoteServer = 10888
        usp_System_DeleteRemoteServer = 10889
        usp_System_ProcessDBScheduleJob_Reset = 12241
        usp_GetJobIssueAction_Details = 13310
        usp_System_ProcessConfig_SetIsDeploymentInProgress = 13926
        usp_System_ProcessConfig_ReSetIsDeploymentInProgress = 13927
        usp_System_GetConfig_Deployment = 13928
        usp_GetContactLog_ActionCount = 13947
        usp_Permissions_ProcessConfig_ClearSecurityRefresh = 14420
        usp_Permissions_ProcessRevokeAndGrant = 14523
        usp_System_ProcessErrorLog_Retry = 14834
        usp_GetSaleType_BySalesOrder = 14963
        usp_System_GetDBScheduler = 14964
        usp_System_ProcessEventLog_AutoComplete = 14965
        usp_GetClient_SimpleList = 15111
        usp_GetContact_SimpleList = 15117
        usp_GetJob_SimpleList = 15118
        usp_GetIssue_SimpleList = 15132
        usp_GetSalesOrder_List = 15133
        usp_GetMachine_SimpleList = 15134
        usp_GetSupplier_SimpleList = 15135
        usp_GetIssue_List = 15136
        usp_GetClient_List = 15137
        usp_GetJob_List = 15138
        usp_GetMachine_List = 15139
        usp_GetSalesOrderLine_List = 15140
        usp_GetSupplier_List = 15141
        usp_GetIssueAction_List = 15142
        usp_GetSalesOrderLine_GridList = 15143
        usp_System_SaveEventLog_Notes = 15507
        usp_SaveContactLog_Client = 15514
        usp_SaveContactLog_Supplier = 15515
        usp_System_GetEventLog_List = 15523
        usp_System_ProcessDBSchedule_Cancel = 15564
        usp_ProcessJob_Complete = 15684
        usp_System_GetDBScheduler_List = 15720
        usp_GetSalesOrderLine_SparePartList = 15860
        usp_GetSalesOrderLine_AncillaryList = 15861
        usp_GetJobCheckList = 15882
        usp_GetSalesOrderLine_Machine = 15883
        usp_GetPart_List = 15884
        usp_Permissions_SaveDBUser_Options = 16576
        usp_Permissions_GetDBUser_ByUserName = 17113
        usp_Permissions_GetDBUser_List = 17114
        usp_Admin_ProcessDropAllFunctions = 17300
        usp_Permissions_GetDBUserRoleSecurity_List = 17439
        usp_Permissions_GetDBUserRoleSecurity_IsFullAccess = 18031
        usp_Permissions_GetDBUser_ForcedLogOut = 18194
        usp_Permissions_ProcessDBUser_CheckPassword = 18198
        usp_Permissions_ProcessDBUser_ForcedLogOutDateTime = 18199
        usp_Permissions_ProcessDBUser_PasswordResetEmailSent = 18202
        usp_Permissions_ProcessDBUser_SqlLoginAgentPassword = 18205
        usp_Permissions_ProcessDBUserRoleSecurity_Refresh = 18208
        usp_Permissions_SaveDBUserPassword = 18209
        usp_Permissions_GetPermissions_Web = 18443
        usp_System_GetDBProcData = 18562
        usp_System_DeleteDBWebCacheExpiry = 18626
        usp_System_GetDBWebCacheExpiry = 18627
        usp_System_SaveDBWebCacheExpiry = 18628
        usp_Permissions_GetUnauthorisedSession = 18710
        usp_GetJobEngineer_List = 18978
        usp_System_GetLocalDateTime = 19001
        usp_Permissions_GetLoginSession = 19331
        usp_ProcessConfig_IsWebsiteActionNotification = 19793
        usp_System_GetEventLog_DeploymentList = 20114
        usp_System_ProcessErrorLog_Overnight = 20115
        usp_System_ProcessEventLog_Overnight = 20116
        usp_System_ProcessLoginSession_Overnight = 20117
        usp_System_ProcessOvernight = 20221
        usp_ProcessAddress_Copy = 20279
        usp_System_GetConfig_WebStatus = 20871
        usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime = 20883
        usp_Permissions_GetSQLUser_Invalid = 20999
        usp_Permissions_GetSQLUser_Missing = 21000
        usp_Permissions_GetSQLRole_Invalid = 21001
        usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending = 21137
        usp_Permissions_GetDBUser_IsTwoFactorEmailPending = 21138
        usp_Permissions_GetDBUser_IsVerifyEmailPending = 21139
        usp_Permissions_GetDBUser_SimpleList = 21140
        usp_Permissions_GetDBUser_SQLServerList = 21141
        usp_Permissions_ProcessDBUser_DeleteIsNotVerified = 21142
        usp_Permissions_ProcessDBUser_PasswordResetRequest = 21143
        usp_Permissions_ProcessDBUser_PasswordResetRequestAll = 21144
        usp_Permissions_ProcessDBUser_TwoFactorEmailSent = 21145
        usp_Permissions_ProcessDBUser_TwoFactorRequest = 21146
        usp_Permissions_ProcessDBUser_Unauthorised = 21147
        usp_Permissions_ProcessDBUser_ValidateCode = 21148
        usp_Permissions_ProcessDBUser_Verified = 21149
        usp_Permissions_ProcessDBUser_VerifyEmailSent = 21150
        usp_Permissions_ProcessDBUser_VerifyRequest = 21151
        usp_Permissions_ProcessLogin = 21152
        usp_ProcessConfig_IsSecurityRefresh = 21153
        usp_System_ProcessDBUser_ClearPasswordReset = 21154
        usp_System_GetWebsiteAction = 21313
        usp_Permissions_ProcessDBUserPassword_IsCurrent = 21365
        usp_System_GetConfig_SMSAlertRecipientList = 21493
        usp_System_GetErrorLog_SQLTimeoutAlertText = 21494
        usp_System_GetErrorLog_SQLTimeoutList = 21495
        usp_System_GetConfig_UpdateScript = 21568
        usp_System_GetRemoteServer_UpdateScript = 21569
    End Enum

    ''' <summary>Enumeration of MIRELIA Menu Sections.</summary>
    Public Enum DBMenuSection
        ''' <summary>
        ''' The values 29, 30, 32, 43 and 110 are not a sequence, so 31 cast to DBMenuSection has no
        ''' name.
        ''' </summary>
        SalesAndPurchasing = 29
        DataAdmin = 30
        Security = 32
        Tools = 43
        Help = 110
    End Enum

    ''' <summary>Enumeration of MIRELIA Schedule Jobs.</summary>
    ''' <remarks>Active Jobs Only</remarks>
    Public Enum DBScheduleJob
        ''' <summary>
        ''' Each name ends with a database name that also appears in a DBDatabase member, for
        ''' example SecurityRefreshMIRELIAQA here and MIRELIA_SERVER4SQL2019_MIRELIAQA = 206 there.
        ''' The link exists only in the names: no value in this enum equals any DBDatabase value.
        ''' </summary>
        ExecProcRefreshIndexes19216812SQL2017MIRELIA = 441
        BackupDatabase19216812SQL2017MIRELIA = 442
        ManageBackups19216812SQL2017MIRELIA = 473
        SecurityRefreshMIRELIATEST = 749
        SecurityRefresh19216812SQL2017MIRELIA = 750
        BackupToBlob19216812SQL2017MIRELIA = 753
        ManageBlobBackups19216812SQL2017MIRELIA = 754
        ExecProcErrorLogRetry19216812SQL2017MIRELIA = 851
        ExecProcErrorLogOvernight19216812SQL2017MIRELIA = 1665
        ExecProcEventLogOvernight19216812SQL2017MIRELIA = 1666
        ExecProcLoginSessionOvernight19216812SQL2017MIRELIA = 1667
        ExecProcRefreshIndexesMIRELIATEST = 1712
        ExecProcErrorLogRetryMIRELIATEST = 1716
        ExecProcErrorLogOvernightMIRELIATEST = 1870
        ExecProcEventLogOvernightMIRELIATEST = 1871
        ExecProcLoginSessionOvernightMIRELIATEST = 1872
        ExecProcAddressDeleteOrphans19216812SQL2017MIRELIA = 1905
        ExecProcAddressDeleteOrphansMIRELIATEST = 1906
        ExecProcOvernight19216812SQL2017MIRELIA = 1944
        ExecProcOvernightMIRELIATEST = 1945
        ''' <summary>
        ''' A job kind for one database cannot be found by adding a fixed offset to the same kind
        ''' for another database. ExecProcOvernight is 1945 for MIRELIATEST and 1961 for MIRELIAQA,
        ''' a gap of 16, while SecurityRefresh is 749 and 1953.
        ''' </summary>
        SecurityRefreshMIRELIAQA = 1953
        ExecProcRefreshIndexesMIRELIAQA = 1954
        ExecProcErrorLogRetryMIRELIAQA = 1955
        ExecProcErrorLogOvernightMIRELIAQA = 1957
        ExecProcEventLogOvernightMIRELIAQA = 1958
        ExecProcLoginSessionOvernightMIRELIAQA = 1959
        ExecProcAddressDeleteOrphansMIRELIAQA = 1960
        ExecProcOvernightMIRELIAQA = 1961
        ExecProcDBUserDeleteIsNotVerified19216812SQL2017MIRELIA = 2245
        ExecProcDBUserDeleteIsNotVerifiedMIRELIATEST = 2246
        ExecProcDBUserDeleteIsNotVerifiedMIRELIAQA = 2247
        SQLTimeoutAlert19216812SQL2017MIRELIA = 2309
    End Enum

    ''' <summary>Enumeration of MIRELIA Schedule Job Definitions.</summary>
    Public Enum DBScheduleJobDef
        ''' <summary>
        ''' Some names also appear in DBScheduleJob with other numbers.
        ''' BackupDatabase19216812SQL2017MIRELIA is 491 here and 442 there. Casting one enum to the
        ''' other through Integer gives an undefined value, not the member with the same name.
        ''' </summary>
        BackupToBlob = 2
        ''' <summary>
        ''' The names here drop the database suffix used in DBScheduleJob, for example
        ''' ExecProcLoginSessionOvernight = 278 against ExecProcLoginSessionOvernightMIRELIAQA =
        ''' 1959. Nothing in the numbers links a job to its definition.
        ''' </summary>
        ExecProcLoginSessionOvernight = 278
        ExecProcErrorLogRetry = 279
        ExecProcEventLogOvernight = 280
        ExecProcErrorLogOvernight = 281
        ExecProcRefreshIndexes = 282
        ExecProcAddressDeleteOrphans = 286
        ''' <summary>
        ''' These three members keep the database suffix that the other members of this enum drop,
        ''' so deriving one enum's name from the other by adding or removing a suffix does not work
        ''' the same way for them.
        ''' </summary>
        BackupDatabase19216812SQL2017MIRELIA = 491
        ManageBackups19216812SQL2017MIRELIA = 510
        ManageBlobBackups19216812SQL2017MIRELIA = 515
        ''' <summary>
        ''' OperationSubType also has a SecurityRefresh member, with the value 45. CType(596,
        ''' OperationSubType) gives an unnamed value, so the shared name is the only link between
        ''' the two enums.
        ''' </summary>
        SecurityRefresh = 596
        ExecProcOvernight = 614
        ExecProcDBUserDeleteIsNotVerified = 688
        SQLTimeoutAlert = 703
    End Enum

    ''' <summary>Enumeration of MIRELIA Security Groups.</summary>
    Public Enum DBSecurityGroup
        ''' <summary>
        ''' The SecurityGroup module holds the strings System, Admin and Universal Full Access,
        ''' which match these three member names. The strings carry no numbers, so text can be
        ''' matched to 142, 143 or 144 only by comparing names.
        ''' </summary>
        System = 142
        UniversalFullAccess = 143
        Admin = 144
    End Enum

    ''' <summary>Enumeration of MIRELIA User Roles.</summary>
    Public Enum DBUserRole
        ''' <summary>
        ''' Admin and System reuse names from DBSecurityGroup, but with the values 1 and 2 instead
        ''' of 144 and 142. Casting a role to a security group, or the reverse, through Integer
        ''' gives an unnamed value.
        ''' </summary>
        Admin = 1
        System = 2
    End Enum

    ''' <summary>Enumeration of MIRELIA User Role Types.</summary>
    Public Enum DBUserRoleType
        Internal = 1
    End Enum

    ''' <summary>Enumeration of MIRELIA User Status.</summary>
    Public Enum DBUserStatus
        ''' <summary>
        ''' The values run from 1 to 13 without gaps and are plain states, not bit flags. Combining
        ''' PasswordResetEmailPending (3) and ValidNoPassword (6) with Or gives 7, which is Valid
        ''' and not ValidNoPasswordAndPasswordResetEmailPending (5).
        ''' </summary>
        VerifyEmailPending = 1
        NotVerified = 2
        PasswordResetEmailPending = 3
        TwoFactorEmailPending = 4
        ValidNoPasswordAndPasswordResetEmailPending = 5
        ValidNoPassword = 6
        Valid = 7
        Locked = 8
        LockedPasswordResetEmailPending = 9
        LockedUntilPasswordReset = 10
        Unauthorised = 11
        Inactive = 12
        SingleSignOnConfirmationEmailPending = 13
    End Enum

    ''' <summary>Enumeration of MIRELIA User Types.</summary>
    Public Enum DBUserType
        SQLServer = 1
        WebOnly = 2
    End Enum

    ''' <summary>Enumeration of MIRELIA Error Types.</summary>
    Public Enum ErrorType
        ''' <summary>
        ''' The values 3, 6 and 28 are not defined, so CType(6, ErrorType).ToString() returns "6"
        ''' instead of a name.
        ''' </summary>
        SQLException = 1
        SQLPerformance = 2
        WindowsUnhandledException = 4
        WebMethodException = 5
        Login = 7
        JobError = 8
        SQLValidation = 9
        LoginValidation = 10
        WindowsHandledException = 11
        SQLRetrySuccess = 12
        DALError = 13
        DALValidation = 14
        SQLTimeout = 15
        CustomMethodDataError = 16
        CustomMethodUnhandledError = 17
        CustomMethodCacheItemError = 18
        ScreenUnhandledException = 19
        ScreenCacheItemError = 20
        ScreenDataError = 21
        ScreenProcResultError = 22
        CustomMethodProcResultError = 23
        MissingWebUID = 24
        MalwareIdentified = 25
        SecurityIssue = 26
        WebDALInitialised = 27
		''' <summary>
		''' The numbering jumps here from 27 to 29; a new member placed after WebDALInitialised
		''' without a value would get 28.
		''' </summary>
		ScreenRuntimeError = 29
		FileManagementError = 30
		WebApplicationException = 31
	End Enum

    ''' <summary>Enumeration of MIRELIA Event Statuses.</summary>
    Public Enum EventStatus
        ''' <summary>
        ''' The two negative members sit below every concrete status and share no value with them,
        ''' so one Integer can hold either a single status or one of these two; 0 is not a member.
        ''' </summary>
        AllPending = -2
        AllNotCompleted = -1
        InProgress = 1
        Completed = 2
        AbortedWithCriticalError = 3
        Cancelled = 4
        Missing = 5
        Queued = 6
        CompletedWithWarnings = 7
        CompletedWithErrors = 8
        Blocked = 9
        BlackoutTime = 10
    End Enum

    ''' <summary>Enumeration of MIRELIA Event Types.</summary>
    Public Enum EventType
        Schedule = 1
        Immediate = 2
        Local = 3
        Flagged = 4
    End Enum

    ''' <summary>Enumeration of MIRELIA Issue Statuses.</summary>
    Public Enum IssueStatus
        ''' <summary>
        ''' AllExceptComplete is -1, as AllNotCompleted is in EventStatus and JobStatus, but the
        ''' positive values differ: Complete is 4 here, while Completed is 2 in EventStatus.
        ''' </summary>
        AllExceptComplete = -1
        Open = 1
        Scheduled = 2
        InProgress = 3
        Complete = 4
    End Enum

#End Region

#Region "Custom Method Enums"
    Public Enum ActionFilter
        Today = 1
        SevenDays = 2
        ThirtyDays = 3
        All = 4
    End Enum

    Public Enum ActionPriority
        ''' <summary>
        ''' A lower number means a higher priority, so sorting by value in ascending order puts
        ''' VeryHigh (1) first and VeryLow (5) last.
        ''' </summary>
        VeryHigh = 1
        High = 2
        Medium = 3
        Low = 4
        VeryLow = 5
    End Enum

    Public Enum CheckList
        ''' <summary>
        ''' The values run from 1 to 26 without gaps in declaration order, so a loop from 1 to 26
        ''' visits every member.
        ''' </summary>
        OperationPanel = 1
        DisplayScreens = 2
        SafetyOperations = 3
        ToolEyeToolLengthCalibration = 4
        ToolSetting = 5
        ProgrammingAssistance = 6
        MachineComponentSetUp = 7
        MachiningofComponent = 8
        CoolantOilRefilPoints = 9
        CoolantSystem = 10
        AlarmProcedure = 11
        DiagnosticProcedure = 12
        RelativeParameterDescriptions = 13
        ProbingSystem = 14
        Manuals = 15
        AcctestChart = 16
        ParameterList = 17
        NamePlates = 18
        Toolkit = 19
        Tooling = 20
        Options = 21
        DataParametersBackedUp = 22
        MCBoltedDown = 23
        MachineFullyCleaned = 24
        MachineFullyOperational = 25
        SafetyFunctionsOperational = 26
    End Enum

    Public Enum JobStatus
        ''' <summary>
        ''' AllNotClosed (-2) and AllNotCompleted (-1) are below every real status, so a comparison
        ''' such as status &lt; JobStatus.Closed also matches both negatives.
        ''' </summary>
        AllNotClosed = -2
        AllNotCompleted = -1
        Unassigned = 1
        Assigned = 2
        InProgress = 3
        Complete = 4
        Closed = 5
    End Enum

    Public Enum JobType
        Installation = 1
        Demonstration = 2
        FullPMService = 3
        InterimPMService = 4
        Service = 5
    End Enum

    Public Enum MachineInstallationKey
        ''' <summary>
        ''' Each name ends in Lathe (values 1 to 3) or MachiningCentre (values 4 to 8), the two
        ''' members of MachineInstallationType. Only the name suffix ties a key to its type; the key
        ''' values do not encode the type value 1 or 2.
        ''' </summary>
        XZValueLathe = 1
        XYValueLathe = 2
        YZValueLathe = 3
        YZValueMachiningCentre = 4
        XZValueMachiningCentre = 5
        XYValueMachiningCentre = 6
        YValueMachiningCentre = 7
        XValueMachiningCentre = 8
    End Enum

    Public Enum MachineInstallationType
        Lathe = 1
        MachiningCentre = 2
    End Enum

    Public Enum OperationSubType
        ''' <summary>
        ''' The values start at 18 and skip 20, 22 to 26, 28, 29, 32, 34, 35, 38 and 44. Names
        ''' shared with DBScheduleJobDef do not share values, for example BackupToBlob is 46 here
        ''' and 2 there.
        ''' </summary>
        BACPACBackup = 18
        BACPACRestore = 19
        SynchroniseAllData = 21
        Custom = 27
        BackupDatabase = 30
        DataDeploySchedule = 31
        ManageBackups = 33
        ExecuteGenericProcedure = 36
        BCPCopy = 37
        FileImport = 39
        AccessImport = 40
        ExcelImport = 41
        ErrorLogSummary = 42
        FileChecker = 43
        SecurityRefresh = 45
        BackupToBlob = 46
        BlobToBackup = 47
        BAKRestore = 48
        ManageBlobBackups = 49
        SchemaDeployPreview = 50
        DataDeployPreview = 51
        FileRef_DeleteOrphans = 52
        WebsiteActionNotification = 53
        ExecProc = 54
        AzureLevelRestore = 55
        AzureLevelElevate = 56
        SQLTimeoutAlert = 57
        CopyAzureDatabase = 58
    End Enum

    Public Enum OperationType
        ''' <summary>
        ''' 4 is not defined, so Application follows Deployment with the value 5.
        ''' </summary>
        StoredProc = 1
        Custom = 2
        Deployment = 3
        Application = 5
    End Enum

    Public Enum OrderStatus
        ''' <summary>
        ''' Open is 6 and comes after Cancelled, so ordering by value does not put Open first.
        ''' </summary>
        Request = 1
        Quote = 2
        Confirmed = 3
        Installed = 4
        Cancelled = 5
        Open = 6
    End Enum

    Public Enum OrderType
        Machine = 1
        AncillaryEquipment = 2
        SparePart = 3
    End Enum

    Public Enum PMActionType
        ''' <summary>
        ''' None is 1, not 0, so a zero value, such as an unset field, is not None.
        ''' </summary>
        None = 1
        Immediateactionreplacementrequired = 2
        Actionreplacenextservice = 3
    End Enum

    Public Enum PMSection
        ''' <summary>
        ''' TEST = 29 is the only value above 9, and no PMLine name ends with _TEST.
        ''' </summary>
        HydraulicsLubeCoolant = 1
        Pneumatics = 2
        Electrics = 3
        General = 4
        SpindlesHeadstock = 5
        TurretTableATCMag = 6
        Axes = 7
        Tailstock = 8
        OptionsSpecify = 9
        TEST = 29
    End Enum

    Public Enum PMLine
        ''' <summary>
        ''' Each name ends with an underscore and a PMSection member name, so
        ''' GreaseChuck_SpindlesHeadstock belongs by name to SpindlesHeadstock (5). The line values
        ''' run from 1 to 36, skipping 2, 34 and 35, and carry no section number.
        ''' </summary>
        HydraulicSlidewayoil_HydraulicsLubeCoolant = 1
        SpindlelubeChillerfluid_HydraulicsLubeCoolant = 3
        SpindlelubeChillerfilters_HydraulicsLubeCoolant = 4
        HydSlideSpindlelubetestLeakspumpsflowunitesgaugeshosescbalance_HydraulicsLubeCoolant = 5
        CoolantFilters_HydraulicsLubeCoolant = 6
        CoolantoperationLeakspumpshoses_HydraulicsLubeCoolant = 7
        Operationleaks_Pneumatics = 8
        AirPressuregaugespipeshoses_Pneumatics = 9
        Airfilters_Pneumatics = 10
        CabinetcontrolmotorMcfansheatexchangers_Electrics = 11
        WorkOperationconditionlights_Electrics = 12
        Externalguardscoverswindows_General = 13
        Safetyinterlockoperations_General = 14
        Toolmeasureoperation_General = 15
        Toolmeasurecalibration_General = 16
        Maintenancecheckreset_General = 17
        OperationNoiseVibration_SpindlesHeadstock = 18
        AlignmentCaxisrepeatSpindleOrient_SpindlesHeadstock = 19
        BeltsMotorsEncodersSwitchesSensorsCablesConnectors_SpindlesHeadstock = 20
        ChuckoperationToolclamping_SpindlesHeadstock = 21
        OperationNoiseVibration_TurretTableATCMag = 22
        AlignmentTurretcentreline_TurretTableATCMag = 23
        AssemblyMotorEncoderSwitchesSensorsCablesConnectors_TurretTableATCMag = 24
        OperationNoiseVibration_Axes = 25
        PositioningRepeatabilityBacklash_Axes = 26
        BeltsMotorsEncodersSwitchesSensorsCablesConnectors_Axes = 27
        CoversWipers_Axes = 28
        OperationNoiseVibration_Tailstock = 29
        Alignment_Tailstock = 30
        AssemblyDriveSwitchesSensorsCablesConnectors_Tailstock = 31
        OperationNoiseVibration_OptionsSpecify = 32
        AssemblymotorEncoderSwitchesSensorsCablesConnectors_OptionsSpecify = 33
        GreaseChuck_SpindlesHeadstock = 36
    End Enum

    Public Enum ProcType
        ''' <summary>
        ''' GET is bracketed because Get is a Visual Basic keyword. The four members match the Get,
        ''' Save, Process and Delete verbs in DBProcData names, but no value links a DBProcData
        ''' member to its ProcType.
        ''' </summary>
        [GET] = 1
        SAVE = 2
        PROCESS = 3
        DELETE = 4
    End Enum

    Public Enum RemoteServer
        ''' <summary>
        ''' These values are numbered apart from RemoteServerType: MainEmail is 1 while the Email
        ''' type is 3, and BackupBlobStorage and Blob are both 2.
        ''' </summary>
        MainEmail = 1
        BackupBlobStorage = 2
    End Enum

    Public Enum RemoteServerType
        FTP = 1
        Blob = 2
        Email = 3
    End Enum

    Public Enum TrafficLight
        ''' <summary>
        ''' The values run from 1 to 15 without gaps, so CType(16, TrafficLight) is the first
        ''' unnamed value.
        ''' </summary>
        Green = 1
        Amber = 2
        Red = 3
        Blue = 4
        Yellow = 5
        White = 6
        Grey = 7
        DarkGrey = 8
        Purple = 9
        Brown = 10
        Black = 11
        GreyedOut = 12
        Cyan = 13
        LightPurple = 14
        DarkBlue = 15
    End Enum

#End Region

End Module
End Namespace
