' Exposes a long run of database silo objects on AppDBService, each built on demand the first time
' its property is read and then kept for the life of the service object. Every region pairs a
' getter with a Boolean property. The getter constructs the silo's API with
' DBConnection.AppDbCredentials while its field is still Nothing. The Boolean property reports
' whether that getter has handed out an instance, and it only reads a field, so callers can test
' whether a silo was ever used without creating it. No region depends on another, so the
' properties can be read in any order.
Imports MIRELIA.Core.Data
Imports MIRELIA.Common.DTO
Imports MIRELIA.Common.DAL.Silos

Partial Public Class AppDBService
#Region " DBUser_SimpleList "
    ''' <summary>
    ''' Reads only the stored flag, so checking it never constructs the silo, unlike the
    ''' DBUser_SimpleList property below, whose getter builds one on first access.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList_IsInstantiated As Boolean
        Get
            Return _dBUser_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The silo is built lazily: the first read constructs it, and every later read on this
    ''' AppDBService object returns that same instance.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList As Silos.DBUser_SimpleList.API
        Get
            ' Trace: the first read finds the field Nothing, builds the API with the current
            ' AppDbCredentials and stores it. A second read fails the Is Nothing test, skips
            ' construction and returns the stored object.
            If _dBUser_SimpleList Is Nothing Then _dBUser_SimpleList = New Silos.DBUser_SimpleList.API(DBConnection.AppDbCredentials)
            ' Set after the assignment, so the flag is raised only once a silo really exists. If
            ' the constructor throws, this line is never reached, the field stays Nothing, and the
            ' next read tries construction again.
            _dBUser_SimpleList_IsInstantiated = True
            Return _dBUser_SimpleList
        End Get
    End Property
#End Region
#Region " DBUser_SqlLoginAgentPassword "
    ''' <summary>
    ''' Becomes True once the DBUser_SqlLoginAgentPassword getter has returned an instance from this
    ''' service object. The getter itself never sets it back to False.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_SqlLoginAgentPassword_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API
        Get
            ' AppDbCredentials is read only here, on the first access. Later reads reuse the silo
            ' built then, even if DBConnection.AppDbCredentials has changed since.
            If _dBUser_SqlLoginAgentPassword Is Nothing Then _dBUser_SqlLoginAgentPassword = New Silos.DBUser_SqlLoginAgentPassword.API(DBConnection.AppDbCredentials)
            ' Assigned on every read, not just the first. After the first successful read it
            ' changes nothing, but removing it would leave the flag reporting False for a silo
            ' that is in use.
            _dBUser_SqlLoginAgentPassword_IsInstantiated = True
            Return _dBUser_SqlLoginAgentPassword
        End Get
    End Property
#End Region
#Region " DBUser_SQLServerList "
    ''' <summary>
    ''' Reading this does not touch the silo field. Before the getter below has succeeded once, it
    ''' returns whatever value the flag field already holds.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList_IsInstantiated As Boolean
        Get
            Return _dBUser_SQLServerList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The property is ReadOnly, so callers cannot replace the silo. Within this file the backing
    ''' field is assigned only inside this getter.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList As Silos.DBUser_SQLServerList.API
        Get
            ' The Is Nothing test is a reference check. A silo that already exists is returned as
            ' it is, whatever state it is in, and is never rebuilt here.
            If _dBUser_SQLServerList Is Nothing Then _dBUser_SQLServerList = New Silos.DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
            _dBUser_SQLServerList_IsInstantiated = True
            Return _dBUser_SQLServerList
        End Get
    End Property
#End Region
#Region " DBUser_TwoFactorEmailSent "
    Public ReadOnly Property DBUser_TwoFactorEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorEmailSent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The return type is the concrete Silos.DBUser_TwoFactorEmailSent.API, so callers use that
    ''' type's members directly, with no cast.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorEmailSent As Silos.DBUser_TwoFactorEmailSent.API
        Get
            ' These are instance properties, so two AppDBService objects each build and keep their
            ' own silo here. A silo is shared only by callers that hold the same service object.
            If _dBUser_TwoFactorEmailSent Is Nothing Then _dBUser_TwoFactorEmailSent = New Silos.DBUser_TwoFactorEmailSent.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorEmailSent_IsInstantiated = True
            Return _dBUser_TwoFactorEmailSent
        End Get
    End Property
#End Region
#Region " DBUser_TwoFactorRequest "
    Public ReadOnly Property DBUser_TwoFactorRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorRequest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Any state kept inside the returned silo is seen by every caller that reads this property on
    ''' the same service object, because they all receive one instance.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorRequest As Silos.DBUser_TwoFactorRequest.API
        Get
            ' Each region uses its own field and flag. When copying a region, both must be
            ' renamed, or this getter would store into, or raise the flag of, another silo.
            If _dBUser_TwoFactorRequest Is Nothing Then _dBUser_TwoFactorRequest = New Silos.DBUser_TwoFactorRequest.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorRequest_IsInstantiated = True
            Return _dBUser_TwoFactorRequest
        End Get
    End Property
#End Region
#Region " DBUser_Unauthorised "
    Public ReadOnly Property DBUser_Unauthorised_IsInstantiated As Boolean
        Get
            Return _dBUser_Unauthorised_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_Unauthorised As Silos.DBUser_Unauthorised.API
        Get
            ' The constructor argument is the same for every silo in this file, so all of them are
            ' built with DBConnection.AppDbCredentials and none is configured per call.
            If _dBUser_Unauthorised Is Nothing Then _dBUser_Unauthorised = New Silos.DBUser_Unauthorised.API(DBConnection.AppDbCredentials)
            _dBUser_Unauthorised_IsInstantiated = True
            Return _dBUser_Unauthorised
        End Get
    End Property
#End Region
#Region " DBUser_ValidateCode "
    Public ReadOnly Property DBUser_ValidateCode_IsInstantiated As Boolean
        Get
            Return _dBUser_ValidateCode_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this property merely to test whether the silo exists would create it.
    ''' DBUser_ValidateCode_IsInstantiated answers that question without side effects.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode As Silos.DBUser_ValidateCode.API
        Get
            ' Nothing in this getter releases the instance it stores, so once built it stays
            ' referenced by the service object.
            If _dBUser_ValidateCode Is Nothing Then _dBUser_ValidateCode = New Silos.DBUser_ValidateCode.API(DBConnection.AppDbCredentials)
            _dBUser_ValidateCode_IsInstantiated = True
            Return _dBUser_ValidateCode
        End Get
    End Property
#End Region
#Region " DBUser_Verified "
    Public ReadOnly Property DBUser_Verified_IsInstantiated As Boolean
        Get
            Return _dBUser_Verified_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_Verified As Silos.DBUser_Verified.API
        Get
            ' A construction failure propagates out of the property to the caller. No Try block
            ' here catches it or substitutes a default.
            If _dBUser_Verified Is Nothing Then _dBUser_Verified = New Silos.DBUser_Verified.API(DBConnection.AppDbCredentials)
            ' The flag is raised before the return, so a later check of
            ' DBUser_Verified_IsInstantiated sees True even if the caller discarded the returned
            ' object at once.
            _dBUser_Verified_IsInstantiated = True
            Return _dBUser_Verified
        End Get
    End Property
#End Region
#Region " DBUser_VerifyEmailSent "
    Public ReadOnly Property DBUser_VerifyEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_VerifyEmailSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_VerifyEmailSent As Silos.DBUser_VerifyEmailSent.API
        Get
            ' This is a single-line If, so only the assignment is conditional. The flag and return
            ' lines below run on every read.
            If _dBUser_VerifyEmailSent Is Nothing Then _dBUser_VerifyEmailSent = New Silos.DBUser_VerifyEmailSent.API(DBConnection.AppDbCredentials)
            _dBUser_VerifyEmailSent_IsInstantiated = True
            Return _dBUser_VerifyEmailSent
        End Get
    End Property
#End Region
#Region " DBUser_VerifyRequest "
    Public ReadOnly Property DBUser_VerifyRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_VerifyRequest_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_VerifyRequest As Silos.DBUser_VerifyRequest.API
        Get
            ' The getter returns the field rather than a local, so the first caller receives
            ' exactly the object that all later reads return.
            If _dBUser_VerifyRequest Is Nothing Then _dBUser_VerifyRequest = New Silos.DBUser_VerifyRequest.API(DBConnection.AppDbCredentials)
            _dBUser_VerifyRequest_IsInstantiated = True
            Return _dBUser_VerifyRequest
        End Get
    End Property
#End Region
#Region " DBUserPassword "
    Public ReadOnly Property DBUserPassword_IsInstantiated As Boolean
        Get
            Return _dBUserPassword_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserPassword As Silos.DBUserPassword.API
        Get
            ' Example: reading DBUserPassword creates only this silo.
            ' DBUserPassword_IsCurrent_IsInstantiated stays unchanged until its own getter is
            ' read, because the regions share no fields.
            If _dBUserPassword Is Nothing Then _dBUserPassword = New Silos.DBUserPassword.API(DBConnection.AppDbCredentials)
            _dBUserPassword_IsInstantiated = True
            Return _dBUserPassword
        End Get
    End Property
#End Region
#Region " DBUserPassword_IsCurrent "
    ''' <summary>
    ''' This flag belongs to the DBUserPassword_IsCurrent silo, not to DBUserPassword. The name is
    ''' that silo's property name with _IsInstantiated appended.
    ''' </summary>
    Public ReadOnly Property DBUserPassword_IsCurrent_IsInstantiated As Boolean
        Get
            Return _dBUserPassword_IsCurrent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserPassword_IsCurrent As Silos.DBUserPassword_IsCurrent.API
        Get
            ' Unless the constructor throws, the property never returns Nothing: either the field
            ' already held an object, or New has just produced one. Callers need no Nothing check
            ' on the result.
            If _dBUserPassword_IsCurrent Is Nothing Then _dBUserPassword_IsCurrent = New Silos.DBUserPassword_IsCurrent.API(DBConnection.AppDbCredentials)
            _dBUserPassword_IsCurrent_IsInstantiated = True
            Return _dBUserPassword_IsCurrent
        End Get
    End Property
#End Region
#Region " DBUserPermission "
    Public ReadOnly Property DBUserPermission_IsInstantiated As Boolean
        Get
            Return _dBUserPermission_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserPermission As Silos.DBUserPermission.API
        Get
            ' Sequence example: DBUserPermission_IsInstantiated reads False on a fresh object, a
            ' read of DBUserPermission builds the silo, and the flag then reads True.
            If _dBUserPermission Is Nothing Then _dBUserPermission = New Silos.DBUserPermission.API(DBConnection.AppDbCredentials)
            _dBUserPermission_IsInstantiated = True
            Return _dBUserPermission
        End Get
    End Property
#End Region
#Region " DBUserRole "
    Public ReadOnly Property DBUserRole_IsInstantiated As Boolean
        Get
            Return _dBUserRole_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserRole As Silos.DBUserRole.API
        Get
            If _dBUserRole Is Nothing Then _dBUserRole = New Silos.DBUserRole.API(DBConnection.AppDbCredentials)
            _dBUserRole_IsInstantiated = True
            Return _dBUserRole
        End Get
    End Property
#End Region
#Region " DBUserRoleSecurity "
    Public ReadOnly Property DBUserRoleSecurity_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserRoleSecurity As Silos.DBUserRoleSecurity.API
        Get
            If _dBUserRoleSecurity Is Nothing Then _dBUserRoleSecurity = New Silos.DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_IsInstantiated = True
            Return _dBUserRoleSecurity
        End Get
    End Property
#End Region
#Region " DBUserRoleSecurity_IsFullAccess "
    ''' <summary>
    ''' This is the flag for the DBUserRoleSecurity_IsFullAccess silo. It is independent of
    ''' DBUserRoleSecurity_IsInstantiated above, although the names share a prefix.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserRoleSecurity_IsFullAccess As Silos.DBUserRoleSecurity_IsFullAccess.API
        Get
            ' The same lazy pattern applies here. Building DBUserRoleSecurity does not build this
            ' silo, and building this one does not build DBUserRoleSecurity.
            If _dBUserRoleSecurity_IsFullAccess Is Nothing Then _dBUserRoleSecurity_IsFullAccess = New Silos.DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
            Return _dBUserRoleSecurity_IsFullAccess
        End Get
    End Property
#End Region
#Region " DBUserRoleSecurity_List "
    Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserRoleSecurity_List As Silos.DBUserRoleSecurity_List.API
        Get
            If _dBUserRoleSecurity_List Is Nothing Then _dBUserRoleSecurity_List = New Silos.DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_List_IsInstantiated = True
            Return _dBUserRoleSecurity_List
        End Get
    End Property
#End Region
#Region " DBUserRoleSecurity_Refresh "
    Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUserRoleSecurity_Refresh As Silos.DBUserRoleSecurity_Refresh.API
        Get
            ' Construction happens at most once per service object, provided it succeeds, however
            ' many callers read the property.
            If _dBUserRoleSecurity_Refresh Is Nothing Then _dBUserRoleSecurity_Refresh = New Silos.DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_Refresh_IsInstantiated = True
            Return _dBUserRoleSecurity_Refresh
        End Get
    End Property
#End Region
#Region " DBWebCacheExpiry "
    Public ReadOnly Property DBWebCacheExpiry_IsInstantiated As Boolean
        Get
            Return _dBWebCacheExpiry_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBWebCacheExpiry As Silos.DBWebCacheExpiry.API
        Get
            If _dBWebCacheExpiry Is Nothing Then _dBWebCacheExpiry = New Silos.DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
            _dBWebCacheExpiry_IsInstantiated = True
            Return _dBWebCacheExpiry
        End Get
    End Property
#End Region
#Region " DeliveryOption "
    Public ReadOnly Property DeliveryOption_IsInstantiated As Boolean
        Get
            Return _deliveryOption_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DeliveryOption As Silos.DeliveryOption.API
        Get
            ' The field is tested and assigned in the same statement, so the value tested and the
            ' value returned come from one field.
            If _deliveryOption Is Nothing Then _deliveryOption = New Silos.DeliveryOption.API(DBConnection.AppDbCredentials)
            _deliveryOption_IsInstantiated = True
            Return _deliveryOption
        End Get
    End Property
#End Region
#Region " DropAllFunctions "
    Public ReadOnly Property DropAllFunctions_IsInstantiated As Boolean
        Get
            Return _dropAllFunctions_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DropAllFunctions As Silos.DropAllFunctions.API
        Get
            ' Only the silo API object is created here. Nothing on this line or the next two calls
            ' any member of it, so first access alone does no database work from this code.
            If _dropAllFunctions Is Nothing Then _dropAllFunctions = New Silos.DropAllFunctions.API(DBConnection.AppDbCredentials)
            _dropAllFunctions_IsInstantiated = True
            Return _dropAllFunctions
        End Get
    End Property
#End Region
#Region " Engineer "
    Public ReadOnly Property Engineer_IsInstantiated As Boolean
        Get
            Return _engineer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Engineer As Silos.Engineer.API
        Get
            ' The Silos qualifier is needed because, inside this class, a bare Engineer would bind
            ' to this property rather than to the type of the same name.
            If _engineer Is Nothing Then _engineer = New Silos.Engineer.API(DBConnection.AppDbCredentials)
            _engineer_IsInstantiated = True
            Return _engineer
        End Get
    End Property
#End Region
#Region " ErrorLog "
    Public ReadOnly Property ErrorLog_IsInstantiated As Boolean
        Get
            Return _errorLog_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorLog As Silos.ErrorLog.API
        Get
            ' The ErrorLog property and the Silos.ErrorLog type share a name. The qualifier keeps
            ' the New expression resolving to the type.
            If _errorLog Is Nothing Then _errorLog = New Silos.ErrorLog.API(DBConnection.AppDbCredentials)
            _errorLog_IsInstantiated = True
            Return _errorLog
        End Get
    End Property
#End Region
#Region " ErrorLog_Overnight "
    Public ReadOnly Property ErrorLog_Overnight_IsInstantiated As Boolean
        Get
            Return _errorLog_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorLog_Overnight As Silos.ErrorLog_Overnight.API
        Get
            If _errorLog_Overnight Is Nothing Then _errorLog_Overnight = New Silos.ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
            _errorLog_Overnight_IsInstantiated = True
            Return _errorLog_Overnight
        End Get
    End Property
#End Region
#Region " ErrorLog_Retry "
    Public ReadOnly Property ErrorLog_Retry_IsInstantiated As Boolean
        Get
            Return _errorLog_Retry_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorLog_Retry As Silos.ErrorLog_Retry.API
        Get
            ' Reading ErrorLog_Retry does not build ErrorLog, even though the names overlap. Each
            ' silo is created only by its own property.
            If _errorLog_Retry Is Nothing Then _errorLog_Retry = New Silos.ErrorLog_Retry.API(DBConnection.AppDbCredentials)
            _errorLog_Retry_IsInstantiated = True
            Return _errorLog_Retry
        End Get
    End Property
#End Region
#Region " ErrorLog_SQLTimeoutAlertText "
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
        Get
            Return _errorLog_SQLTimeoutAlertText_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText As Silos.ErrorLog_SQLTimeoutAlertText.API
        Get
            If _errorLog_SQLTimeoutAlertText Is Nothing Then _errorLog_SQLTimeoutAlertText = New Silos.ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
            _errorLog_SQLTimeoutAlertText_IsInstantiated = True
            Return _errorLog_SQLTimeoutAlertText
        End Get
    End Property
#End Region
#Region " ErrorLog_SQLTimeoutList "
    Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated As Boolean
        Get
            Return _errorLog_SQLTimeoutList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorLog_SQLTimeoutList As Silos.ErrorLog_SQLTimeoutList.API
        Get
            ' If AppDbCredentials is still unset when this first runs, the silo is built with that
            ' value and kept. A later change to the credentials will not rebuild it.
            If _errorLog_SQLTimeoutList Is Nothing Then _errorLog_SQLTimeoutList = New Silos.ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
            _errorLog_SQLTimeoutList_IsInstantiated = True
            Return _errorLog_SQLTimeoutList
        End Get
    End Property
#End Region
#Region " ErrorType "
    Public ReadOnly Property ErrorType_IsInstantiated As Boolean
        Get
            Return _errorType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ErrorType As Silos.ErrorType.API
        Get
            If _errorType Is Nothing Then _errorType = New Silos.ErrorType.API(DBConnection.AppDbCredentials)
            _errorType_IsInstantiated = True
            Return _errorType
        End Get
    End Property
#End Region
#Region " EventLog "
    Public ReadOnly Property EventLog_IsInstantiated As Boolean
        Get
            Return _eventLog_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog As Silos.EventLog.API
        Get
            If _eventLog Is Nothing Then _eventLog = New Silos.EventLog.API(DBConnection.AppDbCredentials)
            _eventLog_IsInstantiated = True
            Return _eventLog
        End Get
    End Property
#End Region
#Region " EventLog_AutoComplete "
    Public ReadOnly Property EventLog_AutoComplete_IsInstantiated As Boolean
        Get
            Return _eventLog_AutoComplete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_AutoComplete As Silos.EventLog_AutoComplete.API
        Get
            ' The flag and field for EventLog_AutoComplete are separate from those of EventLog.
            ' Checking EventLog_IsInstantiated says nothing about this silo.
            If _eventLog_AutoComplete Is Nothing Then _eventLog_AutoComplete = New Silos.EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
            _eventLog_AutoComplete_IsInstantiated = True
            Return _eventLog_AutoComplete
        End Get
    End Property
#End Region
#Region " EventLog_Complete "
    Public ReadOnly Property EventLog_Complete_IsInstantiated As Boolean
        Get
            Return _eventLog_Complete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_Complete As Silos.EventLog_Complete.API
        Get
            If _eventLog_Complete Is Nothing Then _eventLog_Complete = New Silos.EventLog_Complete.API(DBConnection.AppDbCredentials)
            _eventLog_Complete_IsInstantiated = True
            Return _eventLog_Complete
        End Get
    End Property
#End Region
#Region " EventLog_DeploymentList "
    Public ReadOnly Property EventLog_DeploymentList_IsInstantiated As Boolean
        Get
            Return _eventLog_DeploymentList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_DeploymentList As Silos.EventLog_DeploymentList.API
        Get
            If _eventLog_DeploymentList Is Nothing Then _eventLog_DeploymentList = New Silos.EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
            _eventLog_DeploymentList_IsInstantiated = True
            Return _eventLog_DeploymentList
        End Get
    End Property
#End Region
#Region " EventLog_List "
    Public ReadOnly Property EventLog_List_IsInstantiated As Boolean
        Get
            Return _eventLog_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_List As Silos.EventLog_List.API
        Get
            ' A repeated read costs one reference test and one Boolean store. No new API object is
            ' allocated.
            If _eventLog_List Is Nothing Then _eventLog_List = New Silos.EventLog_List.API(DBConnection.AppDbCredentials)
            _eventLog_List_IsInstantiated = True
            Return _eventLog_List
        End Get
    End Property
#End Region
#Region " EventLog_Notes "
    Public ReadOnly Property EventLog_Notes_IsInstantiated As Boolean
        Get
            Return _eventLog_Notes_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_Notes As Silos.EventLog_Notes.API
        Get
            If _eventLog_Notes Is Nothing Then _eventLog_Notes = New Silos.EventLog_Notes.API(DBConnection.AppDbCredentials)
            _eventLog_Notes_IsInstantiated = True
            Return _eventLog_Notes
        End Get
    End Property
#End Region
#Region " EventLog_Overnight "
    Public ReadOnly Property EventLog_Overnight_IsInstantiated As Boolean
        Get
            Return _eventLog_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventLog_Overnight As Silos.EventLog_Overnight.API
        Get
            If _eventLog_Overnight Is Nothing Then _eventLog_Overnight = New Silos.EventLog_Overnight.API(DBConnection.AppDbCredentials)
            _eventLog_Overnight_IsInstantiated = True
            Return _eventLog_Overnight
        End Get
    End Property
#End Region
#Region " EventStatus "
    Public ReadOnly Property EventStatus_IsInstantiated As Boolean
        Get
            Return _eventStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property EventStatus As Silos.EventStatus.API
        Get
            ' Assigning the flag again on each read keeps it True after the first successful
            ' build, as long as nothing else clears it.
            If _eventStatus Is Nothing Then _eventStatus = New Silos.EventStatus.API(DBConnection.AppDbCredentials)
            _eventStatus_IsInstantiated = True
            Return _eventStatus
        End Get
    End Property
#End Region
#Region " HourOfDay "
    Public ReadOnly Property HourOfDay_IsInstantiated As Boolean
        Get
            Return _hourOfDay_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property HourOfDay As Silos.HourOfDay.API
        Get
            If _hourOfDay Is Nothing Then _hourOfDay = New Silos.HourOfDay.API(DBConnection.AppDbCredentials)
            _hourOfDay_IsInstantiated = True
            Return _hourOfDay
        End Get
    End Property
#End Region
#Region " Issue "
    Public ReadOnly Property Issue_IsInstantiated As Boolean
        Get
            Return _issue_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Issue As Silos.Issue.API
        Get
            If _issue Is Nothing Then _issue = New Silos.Issue.API(DBConnection.AppDbCredentials)
            _issue_IsInstantiated = True
            Return _issue
        End Get
    End Property
#End Region
#Region " Issue_Close "
    Public ReadOnly Property Issue_Close_IsInstantiated As Boolean
        Get
            Return _issue_Close_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Issue_Close As Silos.Issue_Close.API
        Get
            ' The regions can be read in any order. Calling Issue_Close before Issue constructs
            ' only the Issue_Close silo.
            If _issue_Close Is Nothing Then _issue_Close = New Silos.Issue_Close.API(DBConnection.AppDbCredentials)
            _issue_Close_IsInstantiated = True
            Return _issue_Close
        End Get
    End Property
#End Region
#Region " Issue_List "
    Public ReadOnly Property Issue_List_IsInstantiated As Boolean
        Get
            Return _issue_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Issue_List As Silos.Issue_List.API
        Get
            If _issue_List Is Nothing Then _issue_List = New Silos.Issue_List.API(DBConnection.AppDbCredentials)
            _issue_List_IsInstantiated = True
            Return _issue_List
        End Get
    End Property
#End Region
#Region " Issue_ReOpen "
    Public ReadOnly Property Issue_ReOpen_IsInstantiated As Boolean
        Get
            Return _issue_ReOpen_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Issue_ReOpen As Silos.Issue_ReOpen.API
        Get
            If _issue_ReOpen Is Nothing Then _issue_ReOpen = New Silos.Issue_ReOpen.API(DBConnection.AppDbCredentials)
            _issue_ReOpen_IsInstantiated = True
            Return _issue_ReOpen
        End Get
    End Property
#End Region
#Region " Issue_SimpleList "
    Public ReadOnly Property Issue_SimpleList_IsInstantiated As Boolean
        Get
            Return _issue_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Issue_SimpleList As Silos.Issue_SimpleList.API
        Get
            ' Two reads on the same service object return the same instance, so a reference
            ' comparison of the two results is True.
            If _issue_SimpleList Is Nothing Then _issue_SimpleList = New Silos.Issue_SimpleList.API(DBConnection.AppDbCredentials)
            _issue_SimpleList_IsInstantiated = True
            Return _issue_SimpleList
        End Get
    End Property
#End Region
#Region " IssueAction "
    Public ReadOnly Property IssueAction_IsInstantiated As Boolean
        Get
            Return _issueAction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property IssueAction As Silos.IssueAction.API
        Get
            If _issueAction Is Nothing Then _issueAction = New Silos.IssueAction.API(DBConnection.AppDbCredentials)
            _issueAction_IsInstantiated = True
            Return _issueAction
        End Get
    End Property
#End Region
#Region " IssueAction_List "
    Public ReadOnly Property IssueAction_List_IsInstantiated As Boolean
        Get
            Return _issueAction_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property IssueAction_List As Silos.IssueAction_List.API
        Get
            If _issueAction_List Is Nothing Then _issueAction_List = New Silos.IssueAction_List.API(DBConnection.AppDbCredentials)
            _issueAction_List_IsInstantiated = True
            Return _issueAction_List
        End Get
    End Property
#End Region
#Region " IssueStatus "
    Public ReadOnly Property IssueStatus_IsInstantiated As Boolean
        Get
            Return _issueStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property IssueStatus As Silos.IssueStatus.API
        Get
            ' The flag is set only on the path that returns an instance. A caller that sees an
            ' exception from this property can rely on the flag not having been changed by that
            ' failed read.
            If _issueStatus Is Nothing Then _issueStatus = New Silos.IssueStatus.API(DBConnection.AppDbCredentials)
            _issueStatus_IsInstantiated = True
            Return _issueStatus
        End Get
    End Property
#End Region
#Region " Job "
    Public ReadOnly Property Job_IsInstantiated As Boolean
        Get
            Return _job_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job As Silos.Job.API
        Get
            If _job Is Nothing Then _job = New Silos.Job.API(DBConnection.AppDbCredentials)
            _job_IsInstantiated = True
            Return _job
        End Get
    End Property
#End Region
#Region " Job_Close "
    Public ReadOnly Property Job_Close_IsInstantiated As Boolean
        Get
            Return _job_Close_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_Close As Silos.Job_Close.API
        Get
            If _job_Close Is Nothing Then _job_Close = New Silos.Job_Close.API(DBConnection.AppDbCredentials)
            _job_Close_IsInstantiated = True
            Return _job_Close
        End Get
    End Property
#End Region
#Region " Job_Complete "
    Public ReadOnly Property Job_Complete_IsInstantiated As Boolean
        Get
            Return _job_Complete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_Complete As Silos.Job_Complete.API
        Get
            ' Reading the property itself is the only way the shown code creates this silo. No
            ' constructor or other method here pre-builds it.
            If _job_Complete Is Nothing Then _job_Complete = New Silos.Job_Complete.API(DBConnection.AppDbCredentials)
            _job_Complete_IsInstantiated = True
            Return _job_Complete
        End Get
    End Property
#End Region
#Region " Job_FullDetails "
    Public ReadOnly Property Job_FullDetails_IsInstantiated As Boolean
        Get
            Return _job_FullDetails_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_FullDetails As Silos.Job_FullDetails.API
        Get
            If _job_FullDetails Is Nothing Then _job_FullDetails = New Silos.Job_FullDetails.API(DBConnection.AppDbCredentials)
            _job_FullDetails_IsInstantiated = True
            Return _job_FullDetails
        End Get
    End Property
#End Region
#Region " Job_IssueReport "
    Public ReadOnly Property Job_IssueReport_IsInstantiated As Boolean
        Get
            Return _job_IssueReport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_IssueReport As Silos.Job_IssueReport.API
        Get
            If _job_IssueReport Is Nothing Then _job_IssueReport = New Silos.Job_IssueReport.API(DBConnection.AppDbCredentials)
            _job_IssueReport_IsInstantiated = True
            Return _job_IssueReport
        End Get
    End Property
#End Region
#Region " Job_List "
    Public ReadOnly Property Job_List_IsInstantiated As Boolean
        Get
            Return _job_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_List As Silos.Job_List.API
        Get
            ' The Job and Job_List silos are separate objects with separate fields, each built on
            ' its own first read.
            If _job_List Is Nothing Then _job_List = New Silos.Job_List.API(DBConnection.AppDbCredentials)
            _job_List_IsInstantiated = True
            Return _job_List
        End Get
    End Property
#End Region
#Region " Job_ReOpen "
    Public ReadOnly Property Job_ReOpen_IsInstantiated As Boolean
        Get
            Return _job_ReOpen_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_ReOpen As Silos.Job_ReOpen.API
        Get
            If _job_ReOpen Is Nothing Then _job_ReOpen = New Silos.Job_ReOpen.API(DBConnection.AppDbCredentials)
            _job_ReOpen_IsInstantiated = True
            Return _job_ReOpen
        End Get
    End Property
#End Region
#Region " Job_SimpleList "
    Public ReadOnly Property Job_SimpleList_IsInstantiated As Boolean
        Get
            Return _job_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Job_SimpleList As Silos.Job_SimpleList.API
        Get
            If _job_SimpleList Is Nothing Then _job_SimpleList = New Silos.Job_SimpleList.API(DBConnection.AppDbCredentials)
            _job_SimpleList_IsInstantiated = True
            Return _job_SimpleList
        End Get
    End Property
#End Region
#Region " JobCheckList "
    Public ReadOnly Property JobCheckList_IsInstantiated As Boolean
        Get
            Return _jobCheckList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobCheckList As Silos.JobCheckList.API
        Get
            If _jobCheckList Is Nothing Then _jobCheckList = New Silos.JobCheckList.API(DBConnection.AppDbCredentials)
            _jobCheckList_IsInstantiated = True
            Return _jobCheckList
        End Get
    End Property
#End Region
#Region " JobChecklist_Update "
    ''' <summary>
    ''' This region uses the casing Checklist, while the region above uses CheckList. The two are
    ''' distinct properties with separate fields and silo types.
    ''' </summary>
    Public ReadOnly Property JobChecklist_Update_IsInstantiated As Boolean
        Get
            Return _jobChecklist_Update_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobChecklist_Update As Silos.JobChecklist_Update.API
        Get
            If _jobChecklist_Update Is Nothing Then _jobChecklist_Update = New Silos.JobChecklist_Update.API(DBConnection.AppDbCredentials)
            _jobChecklist_Update_IsInstantiated = True
            Return _jobChecklist_Update
        End Get
    End Property
#End Region
#Region " JobEngineer "
    Public ReadOnly Property JobEngineer_IsInstantiated As Boolean
        Get
            Return _jobEngineer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobEngineer As Silos.JobEngineer.API
        Get
            If _jobEngineer Is Nothing Then _jobEngineer = New Silos.JobEngineer.API(DBConnection.AppDbCredentials)
            _jobEngineer_IsInstantiated = True
            Return _jobEngineer
        End Get
    End Property
#End Region
#Region " JobEngineer_List "
    Public ReadOnly Property JobEngineer_List_IsInstantiated As Boolean
        Get
            Return _jobEngineer_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobEngineer_List As Silos.JobEngineer_List.API
        Get
            ' A caller that keeps the returned reference and later reads the property again holds
            ' the same object twice, not two separate silos.
            If _jobEngineer_List Is Nothing Then _jobEngineer_List = New Silos.JobEngineer_List.API(DBConnection.AppDbCredentials)
            _jobEngineer_List_IsInstantiated = True
            Return _jobEngineer_List
        End Get
    End Property
#End Region
#Region " JobIssueAction_Details "
    Public ReadOnly Property JobIssueAction_Details_IsInstantiated As Boolean
        Get
            Return _jobIssueAction_Details_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobIssueAction_Details As Silos.JobIssueAction_Details.API
        Get
            If _jobIssueAction_Details Is Nothing Then _jobIssueAction_Details = New Silos.JobIssueAction_Details.API(DBConnection.AppDbCredentials)
            _jobIssueAction_Details_IsInstantiated = True
            Return _jobIssueAction_Details
        End Get
    End Property
#End Region
#Region " JobOperator "
    Public ReadOnly Property JobOperator_IsInstantiated As Boolean
        Get
            Return _jobOperator_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobOperator As Silos.JobOperator.API
        Get
            If _jobOperator Is Nothing Then _jobOperator = New Silos.JobOperator.API(DBConnection.AppDbCredentials)
            _jobOperator_IsInstantiated = True
            Return _jobOperator
        End Get
    End Property
#End Region
#Region " JobPMService_Details "
    Public ReadOnly Property JobPMService_Details_IsInstantiated As Boolean
        Get
            Return _jobPMService_Details_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property JobPMService_Details As Silos.JobPMService_Details.API
        Get
            ' Like every getter in this file, this hands out one long-lived instance per service
            ' object, so callers should not assume a fresh silo per request.
            If _jobPMService_Details Is Nothing Then _jobPMService_Details = New Silos.JobPMService_Details.API(DBConnection.AppDbCredentials)
            _jobPMService_Details_IsInstantiated = True
            Return _jobPMService_Details
        End Get
    End Property
#End Region
#Region " JobStatus "
    ''' <summary>
    ''' Returns the stored JobStatus flag. Reading it creates nothing.
    ''' </summary>
    Public ReadOnly Property JobStatus_IsInstantiated As Boolean
        Get
            Return _jobStatus_IsInstantiated
        End Get
    End Property
#End Region

End Class
