' Declares, inside the partial class AppDBService, one private field for each database gateway the
' class can hold. Each gateway field is typed as the nested API class of a namespace under
' MIRELIA.Common.DAL.Silos, and each has a Boolean flag named after it. Each flag comes just
' before its gateway field and takes that field's name plus _IsInstantiated, so the two always
' travel as a pair. Two fields stand outside that pattern: a DataTable and an _isInitialised flag.
' No field has an initialiser, so under Visual Basic rules every flag starts as False and every
' reference as Nothing until code in AppDBService assigns it. Because the class is Partial, each
' name must be unique across every declaration of the class.
Imports MIRELIA.Common.DAL.Framework
Partial Public Class AppDBService

#Region "DB Connection Wrappers"

    ''' <summary>
    ''' Holds a plain DataTable, not a Silos API gateway, and it has no _IsInstantiated partner. It
    ''' starts as Nothing. Keep it separate from _dBProcData further down: the two names differ by
    ''' more than letter case, and that difference is what lets both compile.
    ''' </summary>
    Private _dbProcDataData As DataTable

    ''' <summary>
    ''' Class-wide flag that starts as False. Unlike the per-gateway flags, it carries no gateway
    ''' prefix and is not paired with any reference field, so it is unrelated to the
    ''' _X_IsInstantiated naming scheme used below.
    ''' </summary>
    Private _isInitialised As Boolean

    ''' <summary>
    ''' First flag-and-gateway pair. The flag name is the gateway field name with _IsInstantiated
    ''' appended, so this flag belongs to _actionFilter. Here the doc comment sits between flag and
    ''' field; every later pair is on adjacent lines. If a gateway field is renamed and its flag is
    ''' not, the one-to-one naming breaks.
    ''' </summary>
    Private _actionFilter_IsInstantiated As Boolean
    ''' <summary>
    ''' Each gateway's type is the nested API class inside its own namespace under
    ''' MIRELIA.Common.DAL.Silos. The field name repeats that namespace with an underscore in front
    ''' and the first letter in lower case. For example, _address_Copy holds Silos.Address_Copy.API
    ''' and _client_Search holds Silos.Client_Search.API.
    ''' </summary>
    Private _actionFilter As MIRELIA.Common.DAL.Silos.ActionFilter.API
    ''' <summary>
    ''' Pairs run in alphabetical order of their Silos namespace, compared without regard to case.
    ''' ActionPriority precedes AdditionalDemoItem because "ac" comes before "ad", and
    ''' AdditionalDemoItem precedes Address because "addi" comes before "addr". Placing a new pair
    ''' at its alphabetical position keeps every flag easy to find beside its field.
    ''' </summary>
    Private _actionPriority_IsInstantiated As Boolean
    Private _actionPriority As MIRELIA.Common.DAL.Silos.ActionPriority.API
    Private _additionalDemoItem_IsInstantiated As Boolean
    Private _additionalDemoItem As MIRELIA.Common.DAL.Silos.AdditionalDemoItem.API
    ''' <summary>
    ''' Address heads a family of namespaces that share its name as a prefix. The bare name sorts
    ''' first because it is shorter, and the suffixed names follow by what comes after the
    ''' underscore: Address_Copy, then Address_DeleteOrphans, since "c" precedes "d". Each member
    ''' has its own flag and field; they share no storage.
    ''' </summary>
    Private _address_IsInstantiated As Boolean
    Private _address As MIRELIA.Common.DAL.Silos.Address.API
    Private _address_Copy_IsInstantiated As Boolean
    Private _address_Copy As MIRELIA.Common.DAL.Silos.Address_Copy.API
    Private _address_DeleteOrphans_IsInstantiated As Boolean
    Private _address_DeleteOrphans As MIRELIA.Common.DAL.Silos.Address_DeleteOrphans.API
    ''' <summary>
    ''' The Client family follows the same prefix rule. After the shared "Client_", List comes
    ''' before Search, and Search before SimpleList, because "e" precedes "i" at the second letter
    ''' of the suffix.
    ''' </summary>
    Private _client_IsInstantiated As Boolean
    Private _client As MIRELIA.Common.DAL.Silos.Client.API
    Private _client_List_IsInstantiated As Boolean
    Private _client_List As MIRELIA.Common.DAL.Silos.Client_List.API
    Private _client_Search_IsInstantiated As Boolean
    Private _client_Search As MIRELIA.Common.DAL.Silos.Client_Search.API
    Private _client_SimpleList_IsInstantiated As Boolean
    Private _client_SimpleList As MIRELIA.Common.DAL.Silos.Client_SimpleList.API
    ''' <summary>
    ''' The Config family runs from the bare Config namespace through Config_WebStatus. Suffixes are
    ''' compared letter by letter with case ignored. So Config_ClearSecurityRefresh precedes
    ''' Config_Deployment, and Config_IsSecurityRefresh precedes Config_IsWebsiteActionNotification
    ''' because "s" sorts before "w" after the shared "Is".
    ''' </summary>
    Private _config_IsInstantiated As Boolean
    Private _config As MIRELIA.Common.DAL.Silos.Config.API
    Private _config_ClearSecurityRefresh_IsInstantiated As Boolean
    Private _config_ClearSecurityRefresh As MIRELIA.Common.DAL.Silos.Config_ClearSecurityRefresh.API
    Private _config_Deployment_IsInstantiated As Boolean
    Private _config_Deployment As MIRELIA.Common.DAL.Silos.Config_Deployment.API
    ''' <summary>
    ''' This namespace itself begins with Is, so the flag reads
    ''' _config_IsSecurityRefresh_IsInstantiated, and only the final _IsInstantiated is the pairing
    ''' suffix. Searching for "_Is" alone matches both parts of the name. Searching for the full
    ''' gateway field name plus _IsInstantiated finds the flag exactly.
    ''' </summary>
    Private _config_IsSecurityRefresh_IsInstantiated As Boolean
    Private _config_IsSecurityRefresh As MIRELIA.Common.DAL.Silos.Config_IsSecurityRefresh.API
    Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean
    Private _config_IsWebsiteActionNotification As MIRELIA.Common.DAL.Silos.Config_IsWebsiteActionNotification.API
    ''' <summary>
    ''' Config_ReSetIsDeploymentInProgress and Config_SetIsDeploymentInProgress are separate
    ''' namespaces whose names differ only by the leading "Re". The field names keep the namespace's
    ''' capital S in ReSet. The ReSet entry sorts first, and Config_SMSAlertRecipientList lands
    ''' between Config_SetIs… and Config_UpdateScript, because "se" comes before "sm".
    ''' </summary>
    Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
    Private _config_ReSetIsDeploymentInProgress As MIRELIA.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API
    Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean
    Private _config_SetIsDeploymentInProgress As MIRELIA.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API
    Private _config_SMSAlertRecipientList_IsInstantiated As Boolean
    Private _config_SMSAlertRecipientList As MIRELIA.Common.DAL.Silos.Config_SMSAlertRecipientList.API
    Private _config_UpdateScript_IsInstantiated As Boolean
    Private _config_UpdateScript As MIRELIA.Common.DAL.Silos.Config_UpdateScript.API
    Private _config_WebStatus_IsInstantiated As Boolean
    Private _config_WebStatus As MIRELIA.Common.DAL.Silos.Config_WebStatus.API
    ''' <summary>
    ''' Contact_SimpleList precedes ContactLog because, once case is ignored, the underscore
    ''' compares before any letter. So every Contact_ namespace sorts ahead of ContactLog and its
    ''' own ContactLog_ members, and the same rule places DBUser_VerifyRequest ahead of
    ''' DBUserPassword.
    ''' </summary>
    Private _contact_IsInstantiated As Boolean
    Private _contact As MIRELIA.Common.DAL.Silos.Contact.API
    Private _contact_SimpleList_IsInstantiated As Boolean
    Private _contact_SimpleList As MIRELIA.Common.DAL.Silos.Contact_SimpleList.API
    Private _contactLog_IsInstantiated As Boolean
    Private _contactLog As MIRELIA.Common.DAL.Silos.ContactLog.API
    Private _contactLog_ActionCount_IsInstantiated As Boolean
    Private _contactLog_ActionCount As MIRELIA.Common.DAL.Silos.ContactLog_ActionCount.API
    Private _contactLog_ActionList_IsInstantiated As Boolean
    Private _contactLog_ActionList As MIRELIA.Common.DAL.Silos.ContactLog_ActionList.API
    Private _contactLog_Client_IsInstantiated As Boolean
    Private _contactLog_Client As MIRELIA.Common.DAL.Silos.ContactLog_Client.API
    Private _contactLog_Supplier_IsInstantiated As Boolean
    Private _contactLog_Supplier As MIRELIA.Common.DAL.Silos.ContactLog_Supplier.API
    Private _currentVersion_IsInstantiated As Boolean
    Private _currentVersion As MIRELIA.Common.DAL.Silos.CurrentVersion.API
    Private _databaseBackup_IsInstantiated As Boolean
    Private _databaseBackup As MIRELIA.Common.DAL.Silos.DatabaseBackup.API
    ''' <summary>
    ''' The gateway type is written out in full as MIRELIA.Common.DAL.Silos.DayOfWeek.API. A bare
    ''' DayOfWeek could also resolve to the System.DayOfWeek enumeration wherever System is
    ''' imported, and the full path removes that ambiguity. The same applies to other common words
    ''' used as namespace names, such as Region.
    ''' </summary>
    Private _dayOfWeek_IsInstantiated As Boolean
    Private _dayOfWeek As MIRELIA.Common.DAL.Silos.DayOfWeek.API
    ''' <summary>
    ''' Namespaces that begin with an acronym lose only their first capital. DBMenuSection becomes
    ''' _dBMenuSection, PMSection gives _pMSection, and SQLRoleAll gives _sQLRoleAll. A new
    ''' DBExample namespace would therefore get the field _dBExample and the flag
    ''' _dBExample_IsInstantiated.
    ''' </summary>
    Private _dBMenuSection_IsInstantiated As Boolean
    Private _dBMenuSection As MIRELIA.Common.DAL.Silos.DBMenuSection.API
    ''' <summary>
    ''' Visual Basic compares identifiers without regard to case, so _dBProcData, _dbprocdata and
    ''' _DBPROCDATA all name this one field. Any new member whose name differs from an existing one
    ''' only in capitalisation fails to compile as a duplicate, and that includes members declared
    ''' in any other declaration of the partial class.
    ''' </summary>
    Private _dBProcData_IsInstantiated As Boolean
    Private _dBProcData As MIRELIA.Common.DAL.Silos.DBProcData.API
    ''' <summary>
    ''' DBSchedule, DBSchedule_Cancel and DBSchedule_Immediate come before DBScheduleJob because the
    ''' underscore after "DBSchedule" sorts ahead of the "J". DBScheduleJob then opens its own
    ''' family, which ends with DBScheduleJobTable, whose "T" follows the underscore of
    ''' DBScheduleJob_TaskList.
    ''' </summary>
    Private _dBSchedule_IsInstantiated As Boolean
    Private _dBSchedule As MIRELIA.Common.DAL.Silos.DBSchedule.API
    Private _dBSchedule_Cancel_IsInstantiated As Boolean
    Private _dBSchedule_Cancel As MIRELIA.Common.DAL.Silos.DBSchedule_Cancel.API
    Private _dBSchedule_Immediate_IsInstantiated As Boolean
    Private _dBSchedule_Immediate As MIRELIA.Common.DAL.Silos.DBSchedule_Immediate.API
    Private _dBScheduleJob_IsInstantiated As Boolean
    Private _dBScheduleJob As MIRELIA.Common.DAL.Silos.DBScheduleJob.API
    Private _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean
    Private _dBScheduleJob_ClearBlockedUntilDateTime As MIRELIA.Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
    Private _dBScheduleJob_Reset_IsInstantiated As Boolean
    Private _dBScheduleJob_Reset As MIRELIA.Common.DAL.Silos.DBScheduleJob_Reset.API
    Private _dBScheduleJob_TaskList_IsInstantiated As Boolean
    Private _dBScheduleJob_TaskList As MIRELIA.Common.DAL.Silos.DBScheduleJob_TaskList.API
    Private _dBScheduleJobTable_IsInstantiated As Boolean
    Private _dBScheduleJobTable As MIRELIA.Common.DAL.Silos.DBScheduleJobTable.API
    ''' <summary>
    ''' DBScheduler follows DBScheduleJobTable because, after the shared "DBSchedule", "j" sorts
    ''' before "r".
    ''' </summary>
    Private _dBScheduler_IsInstantiated As Boolean
    Private _dBScheduler As MIRELIA.Common.DAL.Silos.DBScheduler.API
    Private _dBScheduler_List_IsInstantiated As Boolean
    Private _dBScheduler_List As MIRELIA.Common.DAL.Silos.DBScheduler_List.API
    Private _dBSecurityGroup_IsInstantiated As Boolean
    Private _dBSecurityGroup As MIRELIA.Common.DAL.Silos.DBSecurityGroup.API
    ''' <summary>
    ''' DBUser opens a long run of one prefix, ordered by suffix: DBUser_ByUserName,
    ''' DBUser_CheckPassword, then DBUser_ClearPasswordReset, since "ch" precedes "cl". A new
    ''' DBUser_ entry belongs at its alphabetical place inside this run, not at the end of the
    ''' region, with its flag directly above its field.
    ''' </summary>
    Private _dBUser_IsInstantiated As Boolean
    Private _dBUser As MIRELIA.Common.DAL.Silos.DBUser.API
    Private _dBUser_ByUserName_IsInstantiated As Boolean
    Private _dBUser_ByUserName As MIRELIA.Common.DAL.Silos.DBUser_ByUserName.API
    Private _dBUser_CheckPassword_IsInstantiated As Boolean
    Private _dBUser_CheckPassword As MIRELIA.Common.DAL.Silos.DBUser_CheckPassword.API
    Private _dBUser_ClearPasswordReset_IsInstantiated As Boolean
    Private _dBUser_ClearPasswordReset As MIRELIA.Common.DAL.Silos.DBUser_ClearPasswordReset.API
    Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean
    Private _dBUser_DeleteIsNotVerified As MIRELIA.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API
    Private _dBUser_ForcedLogOut_IsInstantiated As Boolean
    Private _dBUser_ForcedLogOut As MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOut.API
    Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
    Private _dBUser_ForcedLogOutDateTime As MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API
    Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsAllPasswordResetEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API
    Private _dBUser_IsTwoFactorEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsTwoFactorEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsTwoFactorEmailPending.API
    Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean
    Private _dBUser_IsVerifyEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API
    Private _dBUser_List_IsInstantiated As Boolean
    Private _dBUser_List As MIRELIA.Common.DAL.Silos.DBUser_List.API
    Private _dBUser_Options_IsInstantiated As Boolean
    Private _dBUser_Options As MIRELIA.Common.DAL.Silos.DBUser_Options.API
    Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean
    Private _dBUser_PasswordResetEmailSent As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API
    Private _dBUser_PasswordResetRequest_IsInstantiated As Boolean
    Private _dBUser_PasswordResetRequest As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequest.API
    Private _dBUser_PasswordResetRequestAll_IsInstantiated As Boolean
    Private _dBUser_PasswordResetRequestAll As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API
    Private _dBUser_SimpleList_IsInstantiated As Boolean
    Private _dBUser_SimpleList As MIRELIA.Common.DAL.Silos.DBUser_SimpleList.API
    ''' <summary>
    ''' DBUser_SqlLoginAgentPassword and DBUser_SQLServerList write SQL in different case. Each
    ''' field name copies its namespace's spelling exactly. The order between them is still set by
    ''' case-insensitive comparison, "sqll" before "sqls".
    ''' </summary>
    Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
    Private _dBUser_SqlLoginAgentPassword As MIRELIA.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API
    Private _dBUser_SQLServerList_IsInstantiated As Boolean
    Private _dBUser_SQLServerList As MIRELIA.Common.DAL.Silos.DBUser_SQLServerList.API
    Private _dBUser_TwoFactorEmailSent_IsInstantiated As Boolean
    Private _dBUser_TwoFactorEmailSent As MIRELIA.Common.DAL.Silos.DBUser_TwoFactorEmailSent.API
    Private _dBUser_TwoFactorRequest_IsInstantiated As Boolean
    Private _dBUser_TwoFactorRequest As MIRELIA.Common.DAL.Silos.DBUser_TwoFactorRequest.API
    Private _dBUser_Unauthorised_IsInstantiated As Boolean
    Private _dBUser_Unauthorised As MIRELIA.Common.DAL.Silos.DBUser_Unauthorised.API
    Private _dBUser_ValidateCode_IsInstantiated As Boolean
    Private _dBUser_ValidateCode As MIRELIA.Common.DAL.Silos.DBUser_ValidateCode.API
    Private _dBUser_Verified_IsInstantiated As Boolean
    Private _dBUser_Verified As MIRELIA.Common.DAL.Silos.DBUser_Verified.API
    Private _dBUser_VerifyEmailSent_IsInstantiated As Boolean
    Private _dBUser_VerifyEmailSent As MIRELIA.Common.DAL.Silos.DBUser_VerifyEmailSent.API
    Private _dBUser_VerifyRequest_IsInstantiated As Boolean
    Private _dBUser_VerifyRequest As MIRELIA.Common.DAL.Silos.DBUser_VerifyRequest.API
    ''' <summary>
    ''' DBUserPassword follows the last DBUser_ entry because the underscore ranks before "P". The
    ''' DBUserPassword, DBUserPermission, DBUserRole and DBUserRoleSecurity families then follow in
    ''' letter order, with "pa" before "pe".
    ''' </summary>
    Private _dBUserPassword_IsInstantiated As Boolean
    Private _dBUserPassword As MIRELIA.Common.DAL.Silos.DBUserPassword.API
    Private _dBUserPassword_IsCurrent_IsInstantiated As Boolean
    Private _dBUserPassword_IsCurrent As MIRELIA.Common.DAL.Silos.DBUserPassword_IsCurrent.API
    Private _dBUserPermission_IsInstantiated As Boolean
    Private _dBUserPermission As MIRELIA.Common.DAL.Silos.DBUserPermission.API
    Private _dBUserRole_IsInstantiated As Boolean
    Private _dBUserRole As MIRELIA.Common.DAL.Silos.DBUserRole.API
    Private _dBUserRoleSecurity_IsInstantiated As Boolean
    Private _dBUserRoleSecurity As MIRELIA.Common.DAL.Silos.DBUserRoleSecurity.API
    Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_IsFullAccess As MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API
    Private _dBUserRoleSecurity_List_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_List As MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.API
    Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean
    Private _dBUserRoleSecurity_Refresh As MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API
    Private _dBWebCacheExpiry_IsInstantiated As Boolean
    Private _dBWebCacheExpiry As MIRELIA.Common.DAL.Silos.DBWebCacheExpiry.API
    ''' <summary>
    ''' DeliveryOption comes after every DB namespace because, with case ignored, "db" precedes
    ''' "de". Lowering the first letter to "dB" in the field names therefore does not change where
    ''' these entries sort.
    ''' </summary>
    Private _deliveryOption_IsInstantiated As Boolean
    Private _deliveryOption As MIRELIA.Common.DAL.Silos.DeliveryOption.API
    Private _dropAllFunctions_IsInstantiated As Boolean
    Private _dropAllFunctions As MIRELIA.Common.DAL.Silos.DropAllFunctions.API
    Private _engineer_IsInstantiated As Boolean
    Private _engineer As MIRELIA.Common.DAL.Silos.Engineer.API
    ''' <summary>
    ''' In the ErrorLog family, ErrorLog_SQLTimeoutAlertText precedes ErrorLog_SQLTimeoutList
    ''' because "a" comes before "l". ErrorType follows the whole family because, after "Error", "L"
    ''' sorts before "T".
    ''' </summary>
    Private _errorLog_IsInstantiated As Boolean
    Private _errorLog As MIRELIA.Common.DAL.Silos.ErrorLog.API
    Private _errorLog_Overnight_IsInstantiated As Boolean
    Private _errorLog_Overnight As MIRELIA.Common.DAL.Silos.ErrorLog_Overnight.API
    Private _errorLog_Retry_IsInstantiated As Boolean
    Private _errorLog_Retry As MIRELIA.Common.DAL.Silos.ErrorLog_Retry.API
    Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
    Private _errorLog_SQLTimeoutAlertText As MIRELIA.Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText.API
    Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean
    Private _errorLog_SQLTimeoutList As MIRELIA.Common.DAL.Silos.ErrorLog_SQLTimeoutList.API
    Private _errorType_IsInstantiated As Boolean
    Private _errorType As MIRELIA.Common.DAL.Silos.ErrorType.API
    Private _eventLog_IsInstantiated As Boolean
    Private _eventLog As MIRELIA.Common.DAL.Silos.EventLog.API
    Private _eventLog_AutoComplete_IsInstantiated As Boolean
    Private _eventLog_AutoComplete As MIRELIA.Common.DAL.Silos.EventLog_AutoComplete.API
    Private _eventLog_Complete_IsInstantiated As Boolean
    Private _eventLog_Complete As MIRELIA.Common.DAL.Silos.EventLog_Complete.API
    Private _eventLog_DeploymentList_IsInstantiated As Boolean
    Private _eventLog_DeploymentList As MIRELIA.Common.DAL.Silos.EventLog_DeploymentList.API
    Private _eventLog_List_IsInstantiated As Boolean
    Private _eventLog_List As MIRELIA.Common.DAL.Silos.EventLog_List.API
    Private _eventLog_Notes_IsInstantiated As Boolean
    Private _eventLog_Notes As MIRELIA.Common.DAL.Silos.EventLog_Notes.API
    Private _eventLog_Overnight_IsInstantiated As Boolean
    Private _eventLog_Overnight As MIRELIA.Common.DAL.Silos.EventLog_Overnight.API
    Private _eventStatus_IsInstantiated As Boolean
    Private _eventStatus As MIRELIA.Common.DAL.Silos.EventStatus.API
    Private _hourOfDay_IsInstantiated As Boolean
    Private _hourOfDay As MIRELIA.Common.DAL.Silos.HourOfDay.API
    Private _issue_IsInstantiated As Boolean
    Private _issue As MIRELIA.Common.DAL.Silos.Issue.API
    Private _issue_Close_IsInstantiated As Boolean
    Private _issue_Close As MIRELIA.Common.DAL.Silos.Issue_Close.API
    Private _issue_List_IsInstantiated As Boolean
    Private _issue_List As MIRELIA.Common.DAL.Silos.Issue_List.API
    Private _issue_ReOpen_IsInstantiated As Boolean
    Private _issue_ReOpen As MIRELIA.Common.DAL.Silos.Issue_ReOpen.API
    Private _issue_SimpleList_IsInstantiated As Boolean
    Private _issue_SimpleList As MIRELIA.Common.DAL.Silos.Issue_SimpleList.API
    Private _issueAction_IsInstantiated As Boolean
    Private _issueAction As MIRELIA.Common.DAL.Silos.IssueAction.API
    Private _issueAction_List_IsInstantiated As Boolean
    Private _issueAction_List As MIRELIA.Common.DAL.Silos.IssueAction_List.API
    Private _issueStatus_IsInstantiated As Boolean
    Private _issueStatus As MIRELIA.Common.DAL.Silos.IssueStatus.API
    Private _job_IsInstantiated As Boolean
    Private _job As MIRELIA.Common.DAL.Silos.Job.API
    Private _job_Close_IsInstantiated As Boolean
    Private _job_Close As MIRELIA.Common.DAL.Silos.Job_Close.API
    Private _job_Complete_IsInstantiated As Boolean
    Private _job_Complete As MIRELIA.Common.DAL.Silos.Job_Complete.API
    Private _job_FullDetails_IsInstantiated As Boolean
    Private _job_FullDetails As MIRELIA.Common.DAL.Silos.Job_FullDetails.API
    Private _job_IssueReport_IsInstantiated As Boolean
    Private _job_IssueReport As MIRELIA.Common.DAL.Silos.Job_IssueReport.API
    Private _job_List_IsInstantiated As Boolean
    Private _job_List As MIRELIA.Common.DAL.Silos.Job_List.API
    Private _job_ReOpen_IsInstantiated As Boolean
    Private _job_ReOpen As MIRELIA.Common.DAL.Silos.Job_ReOpen.API
    Private _job_SimpleList_IsInstantiated As Boolean
    Private _job_SimpleList As MIRELIA.Common.DAL.Silos.Job_SimpleList.API
    ''' <summary>
    ''' JobCheckList and JobChecklist_Update spell Checklist with different capitals, and each field
    ''' keeps its own namespace's spelling. Since Visual Basic ignores case, writing
    ''' _jobchecklist_update in code still reaches _jobChecklist_Update.
    ''' </summary>
    Private _jobCheckList_IsInstantiated As Boolean
    Private _jobCheckList As MIRELIA.Common.DAL.Silos.JobCheckList.API
    Private _jobChecklist_Update_IsInstantiated As Boolean
    Private _jobChecklist_Update As MIRELIA.Common.DAL.Silos.JobChecklist_Update.API
    Private _jobEngineer_IsInstantiated As Boolean
    Private _jobEngineer As MIRELIA.Common.DAL.Silos.JobEngineer.API
    Private _jobEngineer_List_IsInstantiated As Boolean
    Private _jobEngineer_List As MIRELIA.Common.DAL.Silos.JobEngineer_List.API
    Private _jobIssueAction_Details_IsInstantiated As Boolean
    Private _jobIssueAction_Details As MIRELIA.Common.DAL.Silos.JobIssueAction_Details.API
    Private _jobOperator_IsInstantiated As Boolean
    Private _jobOperator As MIRELIA.Common.DAL.Silos.JobOperator.API
    ''' <summary>
    ''' Only the first character of a field name is lowered. JobPMService_Details therefore keeps
    ''' its inner PM capitals as _jobPMService_Details, just as Config_SMSAlertRecipientList keeps
    ''' SMS.
    ''' </summary>
    Private _jobPMService_Details_IsInstantiated As Boolean
    Private _jobPMService_Details As MIRELIA.Common.DAL.Silos.JobPMService_Details.API
    Private _jobStatus_IsInstantiated As Boolean
    Private _jobStatus As MIRELIA.Common.DAL.Silos.JobStatus.API
    Private _jobType_IsInstantiated As Boolean
    Private _jobType As MIRELIA.Common.DAL.Silos.JobType.API
    Private _localDateTime_IsInstantiated As Boolean
    Private _localDateTime As MIRELIA.Common.DAL.Silos.LocalDateTime.API
    Private _login_IsInstantiated As Boolean
    Private _login As MIRELIA.Common.DAL.Silos.Login.API
    Private _loginSession_IsInstantiated As Boolean
    Private _loginSession As MIRELIA.Common.DAL.Silos.LoginSession.API
    Private _loginSession_Overnight_IsInstantiated As Boolean
    Private _loginSession_Overnight As MIRELIA.Common.DAL.Silos.LoginSession_Overnight.API
    Private _machine_IsInstantiated As Boolean
    Private _machine As MIRELIA.Common.DAL.Silos.Machine.API
    Private _machine_List_IsInstantiated As Boolean
    Private _machine_List As MIRELIA.Common.DAL.Silos.Machine_List.API
    Private _machine_SimpleList_IsInstantiated As Boolean
    Private _machine_SimpleList As MIRELIA.Common.DAL.Silos.Machine_SimpleList.API
    Private _machine_Transfer_IsInstantiated As Boolean
    Private _machine_Transfer As MIRELIA.Common.DAL.Silos.Machine_Transfer.API
    Private _machineControlSystem_IsInstantiated As Boolean
    Private _machineControlSystem As MIRELIA.Common.DAL.Silos.MachineControlSystem.API
    ''' <summary>
    ''' The MergeDuplicate gateways stay with their own families rather than together.
    ''' MachineControlSystem_MergeDuplicate, MachineModel_MergeDuplicate and
    ''' MachineRange_MergeDuplicate each directly follow their base namespace, because grouping is
    ''' by the leading name, not by the shared suffix.
    ''' </summary>
    Private _machineControlSystem_MergeDuplicate_IsInstantiated As Boolean
    Private _machineControlSystem_MergeDuplicate As MIRELIA.Common.DAL.Silos.MachineControlSystem_MergeDuplicate.API
    Private _machineInstallation_IsInstantiated As Boolean
    Private _machineInstallation As MIRELIA.Common.DAL.Silos.MachineInstallation.API
    Private _machineInstallationDetails_IsInstantiated As Boolean
    Private _machineInstallationDetails As MIRELIA.Common.DAL.Silos.MachineInstallationDetails.API
    Private _machineIssue_IsInstantiated As Boolean
    Private _machineIssue As MIRELIA.Common.DAL.Silos.MachineIssue.API
    Private _machineModel_IsInstantiated As Boolean
    Private _machineModel As MIRELIA.Common.DAL.Silos.MachineModel.API
    Private _machineModel_MergeDuplicate_IsInstantiated As Boolean
    Private _machineModel_MergeDuplicate As MIRELIA.Common.DAL.Silos.MachineModel_MergeDuplicate.API
    Private _machineRange_IsInstantiated As Boolean
    Private _machineRange As MIRELIA.Common.DAL.Silos.MachineRange.API
    Private _machineRange_MergeDuplicate_IsInstantiated As Boolean
    Private _machineRange_MergeDuplicate As MIRELIA.Common.DAL.Silos.MachineRange_MergeDuplicate.API
    Private _orderStatus_IsInstantiated As Boolean
    Private _orderStatus As MIRELIA.Common.DAL.Silos.OrderStatus.API
    Private _orderType_IsInstantiated As Boolean
    Private _orderType As MIRELIA.Common.DAL.Silos.OrderType.API
    ''' <summary>
    ''' Besides this standalone Overnight namespace, ErrorLog_Overnight, EventLog_Overnight and
    ''' LoginSession_Overnight each exist as a separate type with their own flag and field. Each is
    ''' placed by its leading name, not next to this one.
    ''' </summary>
    Private _overnight_IsInstantiated As Boolean
    Private _overnight As MIRELIA.Common.DAL.Silos.Overnight.API
    Private _part_IsInstantiated As Boolean
    Private _part As MIRELIA.Common.DAL.Silos.Part.API
    Private _part_List_IsInstantiated As Boolean
    Private _part_List As MIRELIA.Common.DAL.Silos.Part_List.API
    Private _part_Search_IsInstantiated As Boolean
    Private _part_Search As MIRELIA.Common.DAL.Silos.Part_Search.API
    ''' <summary>
    ''' The singular PermissionType sorts after the plural Permissions family because its eleventh
    ''' letter, "t", follows "s". That leaves Permissions_Web between Permissions and
    ''' PermissionType.
    ''' </summary>
    Private _permissions_IsInstantiated As Boolean
    Private _permissions As MIRELIA.Common.DAL.Silos.Permissions.API
    Private _permissions_Web_IsInstantiated As Boolean
    Private _permissions_Web As MIRELIA.Common.DAL.Silos.Permissions_Web.API
    Private _permissionType_IsInstantiated As Boolean
    Private _permissionType As MIRELIA.Common.DAL.Silos.PermissionType.API
    ''' <summary>
    ''' PMAction_Update precedes PMActionType under the underscore rule. Both field names start with
    ''' _pM, and the first one's flag is _pMAction_Update_IsInstantiated.
    ''' </summary>
    Private _pMAction_Update_IsInstantiated As Boolean
    Private _pMAction_Update As MIRELIA.Common.DAL.Silos.PMAction_Update.API
    Private _pMActionType_IsInstantiated As Boolean
    Private _pMActionType As MIRELIA.Common.DAL.Silos.PMActionType.API
    Private _pMSection_IsInstantiated As Boolean
    Private _pMSection As MIRELIA.Common.DAL.Silos.PMSection.API
    Private _refreshIndexes_IsInstantiated As Boolean
    Private _refreshIndexes As MIRELIA.Common.DAL.Silos.RefreshIndexes.API
    Private _refreshViews_IsInstantiated As Boolean
    Private _refreshViews As MIRELIA.Common.DAL.Silos.RefreshViews.API
    Private _region_IsInstantiated As Boolean
    Private _region As MIRELIA.Common.DAL.Silos.Region.API
    Private _remoteServer_IsInstantiated As Boolean
    Private _remoteServer As MIRELIA.Common.DAL.Silos.RemoteServer.API
    Private _remoteServer_UpdateScript_IsInstantiated As Boolean
    Private _remoteServer_UpdateScript As MIRELIA.Common.DAL.Silos.RemoteServer_UpdateScript.API
    Private _remoteServerType_IsInstantiated As Boolean
    Private _remoteServerType As MIRELIA.Common.DAL.Silos.RemoteServerType.API
    Private _revokeAndGrant_IsInstantiated As Boolean
    Private _revokeAndGrant As MIRELIA.Common.DAL.Silos.RevokeAndGrant.API
    ''' <summary>
    ''' SalesOrder's suffixed entries come before SalesOrderLine because the underscore sorts before
    ''' "L". SaleType_BySalesOrder comes after the whole SalesOrderLine family because "sales" and
    ''' "salet" are separated at the fifth letter, "s" before "t".
    ''' </summary>
    Private _salesOrder_IsInstantiated As Boolean
    Private _salesOrder As MIRELIA.Common.DAL.Silos.SalesOrder.API
    Private _salesOrder_CalcTotals_IsInstantiated As Boolean
    Private _salesOrder_CalcTotals As MIRELIA.Common.DAL.Silos.SalesOrder_CalcTotals.API
    Private _salesOrder_Cancel_IsInstantiated As Boolean
    Private _salesOrder_Cancel As MIRELIA.Common.DAL.Silos.SalesOrder_Cancel.API
    Private _salesOrder_Confirm_IsInstantiated As Boolean
    Private _salesOrder_Confirm As MIRELIA.Common.DAL.Silos.SalesOrder_Confirm.API
    Private _salesOrder_List_IsInstantiated As Boolean
    Private _salesOrder_List As MIRELIA.Common.DAL.Silos.SalesOrder_List.API
    Private _salesOrder_Quotation_IsInstantiated As Boolean
    Private _salesOrder_Quotation As MIRELIA.Common.DAL.Silos.SalesOrder_Quotation.API
    Private _salesOrder_ReOpen_IsInstantiated As Boolean
    Private _salesOrder_ReOpen As MIRELIA.Common.DAL.Silos.SalesOrder_ReOpen.API
    Private _salesOrder_Requisition_IsInstantiated As Boolean
    Private _salesOrder_Requisition As MIRELIA.Common.DAL.Silos.SalesOrder_Requisition.API
    Private _salesOrderLine_IsInstantiated As Boolean
    Private _salesOrderLine As MIRELIA.Common.DAL.Silos.SalesOrderLine.API
    Private _salesOrderLine_AncillaryList_IsInstantiated As Boolean
    Private _salesOrderLine_AncillaryList As MIRELIA.Common.DAL.Silos.SalesOrderLine_AncillaryList.API
    Private _salesOrderLine_GridList_IsInstantiated As Boolean
    Private _salesOrderLine_GridList As MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.API
    Private _salesOrderLine_List_IsInstantiated As Boolean
    Private _salesOrderLine_List As MIRELIA.Common.DAL.Silos.SalesOrderLine_List.API
    Private _salesOrderLine_Machine_IsInstantiated As Boolean
    Private _salesOrderLine_Machine As MIRELIA.Common.DAL.Silos.SalesOrderLine_Machine.API
    Private _salesOrderLine_SparePartList_IsInstantiated As Boolean
    Private _salesOrderLine_SparePartList As MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.API
    Private _saleType_BySalesOrder_IsInstantiated As Boolean
    Private _saleType_BySalesOrder As MIRELIA.Common.DAL.Silos.SaleType_BySalesOrder.API
    ''' <summary>
    ''' ServerEdition precedes the SQL namespaces because "se" sorts before "sq". Among those,
    ''' SQLRole_Invalid sits above SQLRoleAll under the underscore rule, and SQLRoleMember_AddAll
    ''' follows SQLRoleAll because "a" precedes "m".
    ''' </summary>
    Private _serverEdition_IsInstantiated As Boolean
    Private _serverEdition As MIRELIA.Common.DAL.Silos.ServerEdition.API
    Private _sQLRole_Invalid_IsInstantiated As Boolean
    Private _sQLRole_Invalid As MIRELIA.Common.DAL.Silos.SQLRole_Invalid.API
    Private _sQLRoleAll_IsInstantiated As Boolean
    Private _sQLRoleAll As MIRELIA.Common.DAL.Silos.SQLRoleAll.API
    Private _sQLRoleMember_AddAll_IsInstantiated As Boolean
    Private _sQLRoleMember_AddAll As MIRELIA.Common.DAL.Silos.SQLRoleMember_AddAll.API
    Private _sQLRoleMember_DropAll_IsInstantiated As Boolean
    Private _sQLRoleMember_DropAll As MIRELIA.Common.DAL.Silos.SQLRoleMember_DropAll.API
    Private _sQLUser_Invalid_IsInstantiated As Boolean
    Private _sQLUser_Invalid As MIRELIA.Common.DAL.Silos.SQLUser_Invalid.API
    Private _sQLUser_Missing_IsInstantiated As Boolean
    Private _sQLUser_Missing As MIRELIA.Common.DAL.Silos.SQLUser_Missing.API
    ''' <summary>
    ''' The Supplier family closes the list. A namespace that sorts after Supplier_Search would go
    ''' after the last field, still inside the region, with its flag line first.
    ''' </summary>
    Private _supplier_IsInstantiated As Boolean
    Private _supplier As MIRELIA.Common.DAL.Silos.Supplier.API
    Private _supplier_List_IsInstantiated As Boolean
    Private _supplier_List As MIRELIA.Common.DAL.Silos.Supplier_List.API
    Private _supplier_Search_IsInstantiated As Boolean
    Private _supplier_Search As MIRELIA.Common.DAL.Silos.Supplier_Search.API


#End Region


End Class
