' Lazily creates and caches one data-access API object per database silo, and builds each one from
' DBConnection.AppDbCredentials the first time its property is read. Each silo has a pair of
' read-only properties that share a private backing field and a Boolean flag. The accessor
' property creates the object when the field is Nothing, sets the flag to True and returns the
' cached object. The matching _IsInstantiated property only reports the flag and never creates
' anything. Reading any accessor has the side effect of construction, so code that only needs to
' know whether a silo was used should read its flag instead. No call order is required beyond the
' credentials being usable at the moment each silo is first read.
Imports MIRELIA.Common.DAL.Silos

Partial Public Class AppDBService

#Region " Public API Objects "

#Region " ActionFilter "

    ''' <summary>
    ''' Reports whether ActionFilter has been read at least once on this AppDBService instance,
    ''' without constructing the API object. Use it instead of the accessor when creating the object
    ''' would be unwanted.
    ''' </summary>
    Public ReadOnly Property ActionFilter_IsInstantiated As Boolean
        Get
            ' A Boolean backing field starts as False by default, and in the shown code it becomes
            ' True only inside the ActionFilter getter.
            Return _actionFilter_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazy accessor: the first read builds the ActionFilter API and stores it, and every later
    ''' read on the same instance returns that same stored reference.
    ''' </summary>
    Public ReadOnly Property ActionFilter As MIRELIA.Common.DAL.Silos.ActionFilter.API
        Get
            ' The Nothing test means construction happens once. For example, three reads in a row
            ' give one constructor call and three returns of one object.
            If _actionFilter Is Nothing Then
                ' The credentials are read here, at first access, so the cached object was created
                ' with whatever DBConnection.AppDbCredentials returned at that moment. Later reads
                ' do not pass credentials again.
                _actionFilter = New MIRELIA.Common.DAL.Silos.ActionFilter.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is set after construction succeeds. If the constructor throws, the field
            ' stays Nothing and the flag stays False, so the next read tries construction again.
            _actionFilter_IsInstantiated = True

            Return _actionFilter
        End Get
    End Property

#End Region

#Region " ActionPriority "

    ''' <summary>
    ''' Follows the same contract as ActionFilter_IsInstantiated. It is True only after the
    ''' ActionPriority getter has completed at least once, and reading it creates nothing.
    ''' </summary>
    Public ReadOnly Property ActionPriority_IsInstantiated As Boolean
        Get
            Return _actionPriority_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ActionPriority As MIRELIA.Common.DAL.Silos.ActionPriority.API
        Get
            ' A field that is still Nothing means ActionPriority has never been built successfully
            ' on this instance, so the constructor runs here.
            If _actionPriority Is Nothing Then
                _actionPriority = New MIRELIA.Common.DAL.Silos.ActionPriority.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is assigned on every read, not only the first. Writing True again is
            ' harmless and keeps the flag in step with the non-Nothing field.
            _actionPriority_IsInstantiated = True

            Return _actionPriority
        End Get
    End Property

#End Region

#Region " AdditionalDemoItem "

    ''' <summary>
    ''' Returns False until AdditionalDemoItem has been read through its accessor on this instance.
    ''' </summary>
    Public ReadOnly Property AdditionalDemoItem_IsInstantiated As Boolean
        Get
            Return _additionalDemoItem_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Every caller of this property on the same AppDBService gets the same AdditionalDemoItem API
    ''' reference, so any state that object holds is shared between those callers.
    ''' </summary>
    Public ReadOnly Property AdditionalDemoItem As MIRELIA.Common.DAL.Silos.AdditionalDemoItem.API
        Get
            If _additionalDemoItem Is Nothing Then
                ' Construction depends on DBConnection.AppDbCredentials being available at this
                ' point. An exception here passes straight out of the property getter.
                _additionalDemoItem = New MIRELIA.Common.DAL.Silos.AdditionalDemoItem.API(DBConnection.AppDbCredentials)
            End If

            _additionalDemoItem_IsInstantiated = True

            Return _additionalDemoItem
        End Get
    End Property

#End Region

#Region " Address "

    ''' <summary>
    ''' Trace: on a new AppDBService this returns False. After one read of Address it returns True,
    ''' and it stays True for later reads in the shown code.
    ''' </summary>
    Public ReadOnly Property Address_IsInstantiated As Boolean
        Get
            Return _address_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read of Address fills its field. A second read finds the field set, skips
    ''' construction and returns the same object.
    ''' </summary>
    Public ReadOnly Property Address As MIRELIA.Common.DAL.Silos.Address.API
        Get
            If _address Is Nothing Then
                _address = New MIRELIA.Common.DAL.Silos.Address.API(DBConnection.AppDbCredentials)
            End If

            _address_IsInstantiated = True

            Return _address
        End Get
    End Property

#End Region

#Region " Address_Copy "

    ''' <summary>
    ''' Address_Copy has its own flag, separate from Address_IsInstantiated. Reading Address never
    ''' makes this return True.
    ''' </summary>
    Public ReadOnly Property Address_Copy_IsInstantiated As Boolean
        Get
            Return _address_Copy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The backing field for Address_Copy is independent of the Address field, so each silo is
    ''' constructed and cached on its own.
    ''' </summary>
    Public ReadOnly Property Address_Copy As MIRELIA.Common.DAL.Silos.Address_Copy.API
        Get
            If _address_Copy Is Nothing Then
                _address_Copy = New MIRELIA.Common.DAL.Silos.Address_Copy.API(DBConnection.AppDbCredentials)
            End If

            _address_Copy_IsInstantiated = True

            Return _address_Copy
        End Get
    End Property

#End Region

#Region " Address_DeleteOrphans "

    ''' <summary>
    ''' Returns False until Address_DeleteOrphans has been read, even when Address or Address_Copy
    ''' is already cached.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
        Get
            Return _address_DeleteOrphans_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, like every other accessor here. The API object exists only after the first
    ''' read of this property.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans As MIRELIA.Common.DAL.Silos.Address_DeleteOrphans.API
        Get
            If _address_DeleteOrphans Is Nothing Then
                ' This is the only place in this class's getters that assigns
                ' _address_DeleteOrphans. A non-Nothing field therefore means this line has run.
                _address_DeleteOrphans = New MIRELIA.Common.DAL.Silos.Address_DeleteOrphans.API(DBConnection.AppDbCredentials)
            End If

            _address_DeleteOrphans_IsInstantiated = True

            Return _address_DeleteOrphans
        End Get
    End Property

#End Region

#Region " Client "

    ''' <summary>
    ''' Reading this flag does not touch _client, so it is a way to inspect whether Client was used
    ''' without causing a database API to be created.
    ''' </summary>
    Public ReadOnly Property Client_IsInstantiated As Boolean
        Get
            Return _client_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Client returns one cached API per AppDBService instance. A separate AppDBService builds and
    ''' caches its own Client API.
    ''' </summary>
    Public ReadOnly Property Client As MIRELIA.Common.DAL.Silos.Client.API
        Get
            If _client Is Nothing Then
                _client = New MIRELIA.Common.DAL.Silos.Client.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is set before the return, so by the time a caller holds the Client object,
            ' Client_IsInstantiated already reports True.
            _client_IsInstantiated = True

            Return _client
        End Get
    End Property

#End Region

#Region " Client_List "

    ''' <summary>
    ''' Tracks only Client_List. Reading Client or Client_Search leaves this False.
    ''' </summary>
    Public ReadOnly Property Client_List_IsInstantiated As Boolean
        Get
            Return _client_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' On first access the Client_List API is constructed with the application credentials and then
    ''' reused for the lifetime of this AppDBService.
    ''' </summary>
    Public ReadOnly Property Client_List As MIRELIA.Common.DAL.Silos.Client_List.API
        Get
            If _client_List Is Nothing Then
                _client_List = New MIRELIA.Common.DAL.Silos.Client_List.API(DBConnection.AppDbCredentials)
            End If

            _client_List_IsInstantiated = True

            Return _client_List
        End Get
    End Property

#End Region

#Region " Client_Search "

    ''' <summary>
    ''' Returns True once Client_Search has been read through its accessor on this instance.
    ''' </summary>
    Public ReadOnly Property Client_Search_IsInstantiated As Boolean
        Get
            Return _client_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Client_Search follows the same check-construct-flag-return order as the other accessors. If
    ''' that order is changed to set the flag first, a failed construction would leave the flag True
    ''' while the field is still Nothing.
    ''' </summary>
    Public ReadOnly Property Client_Search As MIRELIA.Common.DAL.Silos.Client_Search.API
        Get
            If _client_Search Is Nothing Then
                _client_Search = New MIRELIA.Common.DAL.Silos.Client_Search.API(DBConnection.AppDbCredentials)
            End If

            _client_Search_IsInstantiated = True

            Return _client_Search
        End Get
    End Property

#End Region

#Region " Client_SimpleList "

    ''' <summary>
    ''' False until Client_SimpleList has been read at least once.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList_IsInstantiated As Boolean
        Get
            Return _client_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Each read after the first returns the stored Client_SimpleList API without calling its
    ''' constructor again.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList As MIRELIA.Common.DAL.Silos.Client_SimpleList.API
        Get
            If _client_SimpleList Is Nothing Then
                _client_SimpleList = New MIRELIA.Common.DAL.Silos.Client_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _client_SimpleList_IsInstantiated = True

            Return _client_SimpleList
        End Get
    End Property

#End Region

#Region " Config "

    ''' <summary>
    ''' Reports use of the Config silo only. The many Config_ silos below each keep their own flag.
    ''' </summary>
    Public ReadOnly Property Config_IsInstantiated As Boolean
        Get
            Return _config_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The Config API is created on first read. Reading any of the Config_ properties below does
    ''' not construct it.
    ''' </summary>
    Public ReadOnly Property Config As MIRELIA.Common.DAL.Silos.Config.API
        Get
            If _config Is Nothing Then
                ' Credentials are taken from DBConnection at this moment. A later change to what
                ' AppDbCredentials returns does not replace the Config object that is already
                ' cached.
                _config = New MIRELIA.Common.DAL.Silos.Config.API(DBConnection.AppDbCredentials)
            End If

            _config_IsInstantiated = True

            Return _config
        End Get
    End Property

#End Region

#Region " Config_ClearSecurityRefresh "

    ''' <summary>
    ''' True only after Config_ClearSecurityRefresh has been read through its getter.
    ''' </summary>
    Public ReadOnly Property Config_ClearSecurityRefresh_IsInstantiated As Boolean
        Get
            Return _config_ClearSecurityRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazy accessor for the Config_ClearSecurityRefresh API. It is built once and then returned as
    ''' the same reference.
    ''' </summary>
    Public ReadOnly Property Config_ClearSecurityRefresh As MIRELIA.Common.DAL.Silos.Config_ClearSecurityRefresh.API
        Get
            If _config_ClearSecurityRefresh Is Nothing Then
                _config_ClearSecurityRefresh = New MIRELIA.Common.DAL.Silos.Config_ClearSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If

            _config_ClearSecurityRefresh_IsInstantiated = True

            Return _config_ClearSecurityRefresh
        End Get
    End Property

#End Region

#Region " Config_Deployment "

    ''' <summary>
    ''' False on a new AppDBService, and True after the first read of Config_Deployment.
    ''' </summary>
    Public ReadOnly Property Config_Deployment_IsInstantiated As Boolean
        Get
            Return _config_Deployment_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config_Deployment shares nothing with Config except the credential source. Each has its own
    ''' cached API object.
    ''' </summary>
    Public ReadOnly Property Config_Deployment As MIRELIA.Common.DAL.Silos.Config_Deployment.API
        Get
            If _config_Deployment Is Nothing Then
                _config_Deployment = New MIRELIA.Common.DAL.Silos.Config_Deployment.API(DBConnection.AppDbCredentials)
            End If

            _config_Deployment_IsInstantiated = True

            Return _config_Deployment
        End Get
    End Property

#End Region

#Region " Config_IsSecurityRefresh "

    ''' <summary>
    ''' Reports whether Config_IsSecurityRefresh has been read, and reading it causes no
    ''' construction.
    ''' </summary>
    Public ReadOnly Property Config_IsSecurityRefresh_IsInstantiated As Boolean
        Get
            Return _config_IsSecurityRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' When the field is already set, the getter only reassigns the flag and returns the cached
    ''' Config_IsSecurityRefresh API.
    ''' </summary>
    Public ReadOnly Property Config_IsSecurityRefresh As MIRELIA.Common.DAL.Silos.Config_IsSecurityRefresh.API
        Get
            If _config_IsSecurityRefresh Is Nothing Then
                _config_IsSecurityRefresh = New MIRELIA.Common.DAL.Silos.Config_IsSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If

            _config_IsSecurityRefresh_IsInstantiated = True

            Return _config_IsSecurityRefresh
        End Get
    End Property

#End Region

#Region " Config_IsWebsiteActionNotification "

    ''' <summary>
    ''' False until Config_IsWebsiteActionNotification has been accessed on this instance.
    ''' </summary>
    Public ReadOnly Property Config_IsWebsiteActionNotification_IsInstantiated As Boolean
        Get
            Return _config_IsWebsiteActionNotification_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The Config_IsWebsiteActionNotification API is constructed lazily from the application
    ''' credentials and cached in its own field.
    ''' </summary>
    Public ReadOnly Property Config_IsWebsiteActionNotification As MIRELIA.Common.DAL.Silos.Config_IsWebsiteActionNotification.API
        Get
            If _config_IsWebsiteActionNotification Is Nothing Then
                _config_IsWebsiteActionNotification = New MIRELIA.Common.DAL.Silos.Config_IsWebsiteActionNotification.API(DBConnection.AppDbCredentials)
            End If

            _config_IsWebsiteActionNotification_IsInstantiated = True

            Return _config_IsWebsiteActionNotification
        End Get
    End Property

#End Region

#Region " Config_ReSetIsDeploymentInProgress "

    ''' <summary>
    ''' Tracks Config_ReSetIsDeploymentInProgress independently of Config_SetIsDeploymentInProgress.
    ''' Using one does not flag the other.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
        Get
            Return _config_ReSetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the Config_ReSetIsDeploymentInProgress API, and later reads return
    ''' that stored instance.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress As MIRELIA.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API
        Get
            If _config_ReSetIsDeploymentInProgress Is Nothing Then
                _config_ReSetIsDeploymentInProgress = New MIRELIA.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If

            _config_ReSetIsDeploymentInProgress_IsInstantiated = True

            Return _config_ReSetIsDeploymentInProgress
        End Get
    End Property

#End Region

#Region " Config_SetIsDeploymentInProgress "

    ''' <summary>
    ''' True only after Config_SetIsDeploymentInProgress has been read through its getter.
    ''' </summary>
    Public ReadOnly Property Config_SetIsDeploymentInProgress_IsInstantiated As Boolean
        Get
            Return _config_SetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config_SetIsDeploymentInProgress and Config_ReSetIsDeploymentInProgress are separate cached
    ''' objects, each built on its own first access.
    ''' </summary>
    Public ReadOnly Property Config_SetIsDeploymentInProgress As MIRELIA.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API
        Get
            If _config_SetIsDeploymentInProgress Is Nothing Then
                _config_SetIsDeploymentInProgress = New MIRELIA.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If

            _config_SetIsDeploymentInProgress_IsInstantiated = True

            Return _config_SetIsDeploymentInProgress
        End Get
    End Property

#End Region

#Region " Config_SMSAlertRecipientList "

    ''' <summary>
    ''' Reports use of Config_SMSAlertRecipientList without creating it.
    ''' </summary>
    Public ReadOnly Property Config_SMSAlertRecipientList_IsInstantiated As Boolean
        Get
            Return _config_SMSAlertRecipientList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' If the constructor throws on first read, the field stays Nothing and a later read tries
    ''' construction again.
    ''' </summary>
    Public ReadOnly Property Config_SMSAlertRecipientList As MIRELIA.Common.DAL.Silos.Config_SMSAlertRecipientList.API
        Get
            If _config_SMSAlertRecipientList Is Nothing Then
                _config_SMSAlertRecipientList = New MIRELIA.Common.DAL.Silos.Config_SMSAlertRecipientList.API(DBConnection.AppDbCredentials)
            End If

            _config_SMSAlertRecipientList_IsInstantiated = True

            Return _config_SMSAlertRecipientList
        End Get
    End Property

#End Region

#Region " Config_UpdateScript "

    ''' <summary>
    ''' False until Config_UpdateScript has been accessed.
    ''' </summary>
    Public ReadOnly Property Config_UpdateScript_IsInstantiated As Boolean
        Get
            Return _config_UpdateScript_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The Config_UpdateScript API is created once per AppDBService and reused, so repeated reads
    ''' cost only a Nothing check.
    ''' </summary>
    Public ReadOnly Property Config_UpdateScript As MIRELIA.Common.DAL.Silos.Config_UpdateScript.API
        Get
            If _config_UpdateScript Is Nothing Then
                _config_UpdateScript = New MIRELIA.Common.DAL.Silos.Config_UpdateScript.API(DBConnection.AppDbCredentials)
            End If

            _config_UpdateScript_IsInstantiated = True

            Return _config_UpdateScript
        End Get
    End Property

#End Region

#Region " Config_WebStatus "

    ''' <summary>
    ''' True after the first completed read of Config_WebStatus.
    ''' </summary>
    Public ReadOnly Property Config_WebStatus_IsInstantiated As Boolean
        Get
            Return _config_WebStatus_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built Config_WebStatus API, which shares the DBConnection.AppDbCredentials source
    ''' with every other silo in this class.
    ''' </summary>
    Public ReadOnly Property Config_WebStatus As MIRELIA.Common.DAL.Silos.Config_WebStatus.API
        Get
            If _config_WebStatus Is Nothing Then
                _config_WebStatus = New MIRELIA.Common.DAL.Silos.Config_WebStatus.API(DBConnection.AppDbCredentials)
            End If

            _config_WebStatus_IsInstantiated = True

            Return _config_WebStatus
        End Get
    End Property

#End Region

#Region " Contact "

    ''' <summary>
    ''' Reports whether Contact has been read on this instance. Contact_SimpleList and the
    ''' ContactLog silos have their own flags.
    ''' </summary>
    Public ReadOnly Property Contact_IsInstantiated As Boolean
        Get
            Return _contact_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read constructs the Contact API, and every later read returns that same object.
    ''' </summary>
    Public ReadOnly Property Contact As MIRELIA.Common.DAL.Silos.Contact.API
        Get
            If _contact Is Nothing Then
                _contact = New MIRELIA.Common.DAL.Silos.Contact.API(DBConnection.AppDbCredentials)
            End If

            _contact_IsInstantiated = True

            Return _contact
        End Get
    End Property

#End Region

#Region " Contact_SimpleList "

    ''' <summary>
    ''' False until Contact_SimpleList has been read at least once.
    ''' </summary>
    Public ReadOnly Property Contact_SimpleList_IsInstantiated As Boolean
        Get
            Return _contact_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Contact_SimpleList is cached separately from Contact, so reading it does not create the
    ''' Contact API.
    ''' </summary>
    Public ReadOnly Property Contact_SimpleList As MIRELIA.Common.DAL.Silos.Contact_SimpleList.API
        Get
            If _contact_SimpleList Is Nothing Then
                _contact_SimpleList = New MIRELIA.Common.DAL.Silos.Contact_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _contact_SimpleList_IsInstantiated = True

            Return _contact_SimpleList
        End Get
    End Property

#End Region

#Region " ContactLog "

    ''' <summary>
    ''' Tracks ContactLog only. The four ContactLog_ silos that follow keep separate flags.
    ''' </summary>
    Public ReadOnly Property ContactLog_IsInstantiated As Boolean
        Get
            Return _contactLog_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The ContactLog API is built on first access and reused for later reads on the same
    ''' AppDBService.
    ''' </summary>
    Public ReadOnly Property ContactLog As MIRELIA.Common.DAL.Silos.ContactLog.API
        Get
            If _contactLog Is Nothing Then
                _contactLog = New MIRELIA.Common.DAL.Silos.ContactLog.API(DBConnection.AppDbCredentials)
            End If

            _contactLog_IsInstantiated = True

            Return _contactLog
        End Get
    End Property

#End Region

#Region " ContactLog_ActionCount "

    ''' <summary>
    ''' True after ContactLog_ActionCount has been read through its accessor.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionCount_IsInstantiated As Boolean
        Get
            Return _contactLog_ActionCount_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Construction happens only while _contactLog_ActionCount is Nothing. After that, the stored
    ''' API is returned unchanged.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionCount As MIRELIA.Common.DAL.Silos.ContactLog_ActionCount.API
        Get
            If _contactLog_ActionCount Is Nothing Then
                _contactLog_ActionCount = New MIRELIA.Common.DAL.Silos.ContactLog_ActionCount.API(DBConnection.AppDbCredentials)
            End If

            _contactLog_ActionCount_IsInstantiated = True

            Return _contactLog_ActionCount
        End Get
    End Property

#End Region

#Region " ContactLog_ActionList "

    ''' <summary>
    ''' Reports use of ContactLog_ActionList, and reading it does not instantiate anything.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionList_IsInstantiated As Boolean
        Get
            Return _contactLog_ActionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The ContactLog_ActionList API is lazily created with the application credentials and cached.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionList As MIRELIA.Common.DAL.Silos.ContactLog_ActionList.API
        Get
            If _contactLog_ActionList Is Nothing Then
                _contactLog_ActionList = New MIRELIA.Common.DAL.Silos.ContactLog_ActionList.API(DBConnection.AppDbCredentials)
            End If

            _contactLog_ActionList_IsInstantiated = True

            Return _contactLog_ActionList
        End Get
    End Property

#End Region

#Region " ContactLog_Client "

    ''' <summary>
    ''' False until ContactLog_Client has been accessed on this instance.
    ''' </summary>
    Public ReadOnly Property ContactLog_Client_IsInstantiated As Boolean
        Get
            Return _contactLog_Client_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' ContactLog_Client is independent of both Client and ContactLog. Each of the three is built
    ''' only when its own property is read.
    ''' </summary>
    Public ReadOnly Property ContactLog_Client As MIRELIA.Common.DAL.Silos.ContactLog_Client.API
        Get
            If _contactLog_Client Is Nothing Then
                _contactLog_Client = New MIRELIA.Common.DAL.Silos.ContactLog_Client.API(DBConnection.AppDbCredentials)
            End If

            _contactLog_Client_IsInstantiated = True

            Return _contactLog_Client
        End Get
    End Property

#End Region

#Region " ContactLog_Supplier "

    ''' <summary>
    ''' True once ContactLog_Supplier has been read.
    ''' </summary>
    Public ReadOnly Property ContactLog_Supplier_IsInstantiated As Boolean
        Get
            Return _contactLog_Supplier_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the ContactLog_Supplier API, and every later read returns that same
    ''' cached reference.
    ''' </summary>
    Public ReadOnly Property ContactLog_Supplier As MIRELIA.Common.DAL.Silos.ContactLog_Supplier.API
        Get
            If _contactLog_Supplier Is Nothing Then
                _contactLog_Supplier = New MIRELIA.Common.DAL.Silos.ContactLog_Supplier.API(DBConnection.AppDbCredentials)
            End If

            _contactLog_Supplier_IsInstantiated = True

            Return _contactLog_Supplier
        End Get
    End Property

#End Region

#Region " CurrentVersion "

    ''' <summary>
    ''' Reports whether CurrentVersion has been read, without constructing its API.
    ''' </summary>
    Public ReadOnly Property CurrentVersion_IsInstantiated As Boolean
        Get
            Return _currentVersion_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The CurrentVersion API is created once per AppDBService. Any state it holds is shared by all
    ''' callers on this instance.
    ''' </summary>
    Public ReadOnly Property CurrentVersion As MIRELIA.Common.DAL.Silos.CurrentVersion.API
        Get
            If _currentVersion Is Nothing Then
                _currentVersion = New MIRELIA.Common.DAL.Silos.CurrentVersion.API(DBConnection.AppDbCredentials)
            End If

            _currentVersion_IsInstantiated = True

            Return _currentVersion
        End Get
    End Property

#End Region

#Region " DatabaseBackup "

    ''' <summary>
    ''' False until DatabaseBackup has been read at least once.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup_IsInstantiated As Boolean
        Get
            Return _databaseBackup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DatabaseBackup API is constructed lazily, so nothing for this silo is created until the
    ''' property is first used.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup As MIRELIA.Common.DAL.Silos.DatabaseBackup.API
        Get
            If _databaseBackup Is Nothing Then
                _databaseBackup = New MIRELIA.Common.DAL.Silos.DatabaseBackup.API(DBConnection.AppDbCredentials)
            End If

            _databaseBackup_IsInstantiated = True

            Return _databaseBackup
        End Get
    End Property

#End Region

#Region " DayOfWeek "

    ''' <summary>
    ''' Tracks the DayOfWeek silo property declared in this class. It is unrelated to any framework
    ''' DayOfWeek type.
    ''' </summary>
    Public ReadOnly Property DayOfWeek_IsInstantiated As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Because this property is named DayOfWeek, an unqualified DayOfWeek inside AppDBService
    ''' refers to this member. Code in this class that needs System.DayOfWeek has to qualify it.
    ''' </summary>
    Public ReadOnly Property DayOfWeek As MIRELIA.Common.DAL.Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then
                _dayOfWeek = New MIRELIA.Common.DAL.Silos.DayOfWeek.API(DBConnection.AppDbCredentials)
            End If

            _dayOfWeek_IsInstantiated = True

            Return _dayOfWeek
        End Get
    End Property

#End Region

#Region " DBMenuSection "

    ''' <summary>
    ''' True after DBMenuSection has been read through its getter.
    ''' </summary>
    Public ReadOnly Property DBMenuSection_IsInstantiated As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built DBMenuSection API, cached in its own field and returned as the same object each
    ''' time.
    ''' </summary>
    Public ReadOnly Property DBMenuSection As MIRELIA.Common.DAL.Silos.DBMenuSection.API
        Get
            If _dBMenuSection Is Nothing Then
                _dBMenuSection = New MIRELIA.Common.DAL.Silos.DBMenuSection.API(DBConnection.AppDbCredentials)
            End If

            _dBMenuSection_IsInstantiated = True

            Return _dBMenuSection
        End Get
    End Property

#End Region

#Region " DBProcData "

    ''' <summary>
    ''' Reports use of DBProcData without creating the object.
    ''' </summary>
    Public ReadOnly Property DBProcData_IsInstantiated As Boolean
        Get
            Return _dBProcData_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read constructs the DBProcData API from the credentials, and later reads skip
    ''' construction.
    ''' </summary>
    Public ReadOnly Property DBProcData As MIRELIA.Common.DAL.Silos.DBProcData.API
        Get
            If _dBProcData Is Nothing Then
                _dBProcData = New MIRELIA.Common.DAL.Silos.DBProcData.API(DBConnection.AppDbCredentials)
            End If

            _dBProcData_IsInstantiated = True

            Return _dBProcData
        End Get
    End Property

#End Region

#Region " DBSchedule "

    ''' <summary>
    ''' Tracks DBSchedule only. DBSchedule_Cancel, DBSchedule_Immediate and the DBScheduleJob and
    ''' DBScheduler silos each keep their own flag.
    ''' </summary>
    Public ReadOnly Property DBSchedule_IsInstantiated As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBSchedule API is created on first access and reused for the lifetime of this
    ''' AppDBService.
    ''' </summary>
    Public ReadOnly Property DBSchedule As MIRELIA.Common.DAL.Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then
                _dBSchedule = New MIRELIA.Common.DAL.Silos.DBSchedule.API(DBConnection.AppDbCredentials)
            End If

            _dBSchedule_IsInstantiated = True

            Return _dBSchedule
        End Get
    End Property

#End Region

#Region " DBSchedule_Cancel "

    ''' <summary>
    ''' False until DBSchedule_Cancel has been read.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBSchedule_Cancel is a separate cached object. Reading it does not construct DBSchedule.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel As MIRELIA.Common.DAL.Silos.DBSchedule_Cancel.API
        Get
            If _dBSchedule_Cancel Is Nothing Then
                _dBSchedule_Cancel = New MIRELIA.Common.DAL.Silos.DBSchedule_Cancel.API(DBConnection.AppDbCredentials)
            End If

            _dBSchedule_Cancel_IsInstantiated = True

            Return _dBSchedule_Cancel
        End Get
    End Property

#End Region

#Region " DBSchedule_Immediate "

    ''' <summary>
    ''' True once DBSchedule_Immediate has been accessed.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBSchedule_Immediate API is lazily constructed and cached in the same way as its sibling
    ''' silos.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate As MIRELIA.Common.DAL.Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then
                _dBSchedule_Immediate = New MIRELIA.Common.DAL.Silos.DBSchedule_Immediate.API(DBConnection.AppDbCredentials)
            End If

            _dBSchedule_Immediate_IsInstantiated = True

            Return _dBSchedule_Immediate
        End Get
    End Property

#End Region

#Region " DBScheduleJob "

    ''' <summary>
    ''' Reports whether DBScheduleJob has been read on this instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the DBScheduleJob API, and every later read returns the stored
    ''' instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob As MIRELIA.Common.DAL.Silos.DBScheduleJob.API
        Get
            If _dBScheduleJob Is Nothing Then
                _dBScheduleJob = New MIRELIA.Common.DAL.Silos.DBScheduleJob.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduleJob_IsInstantiated = True

            Return _dBScheduleJob
        End Get
    End Property

#End Region

#Region " DBScheduleJob_ClearBlockedUntilDateTime "

    ''' <summary>
    ''' False until DBScheduleJob_ClearBlockedUntilDateTime has been read through its accessor.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' This object is independent of DBScheduleJob and is built only on the first read of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime As MIRELIA.Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
        Get
            If _dBScheduleJob_ClearBlockedUntilDateTime Is Nothing Then
                _dBScheduleJob_ClearBlockedUntilDateTime = New MIRELIA.Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated = True

            Return _dBScheduleJob_ClearBlockedUntilDateTime
        End Get
    End Property

#End Region

#Region " DBScheduleJob_Reset "

    ''' <summary>
    ''' True after DBScheduleJob_Reset has been accessed at least once.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created DBScheduleJob_Reset API. A constructor exception leaves the field empty so
    ''' that a later read can retry.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset As MIRELIA.Common.DAL.Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then
                _dBScheduleJob_Reset = New MIRELIA.Common.DAL.Silos.DBScheduleJob_Reset.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduleJob_Reset_IsInstantiated = True

            Return _dBScheduleJob_Reset
        End Get
    End Property

#End Region

#Region " DBScheduleJob_TaskList "

    ''' <summary>
    ''' Reports use of DBScheduleJob_TaskList without creating it.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBScheduleJob_TaskList API is built once from the credentials and then reused.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList As MIRELIA.Common.DAL.Silos.DBScheduleJob_TaskList.API
        Get
            If _dBScheduleJob_TaskList Is Nothing Then
                _dBScheduleJob_TaskList = New MIRELIA.Common.DAL.Silos.DBScheduleJob_TaskList.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduleJob_TaskList_IsInstantiated = True

            Return _dBScheduleJob_TaskList
        End Get
    End Property

#End Region

#Region " DBScheduleJobTable "

    ''' <summary>
    ''' Tracks DBScheduleJobTable, which has its own flag distinct from DBScheduleJob despite the
    ''' similar name.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable_IsInstantiated As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBScheduleJobTable API is cached separately from DBScheduleJob. Each is created only on
    ''' its own first read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable As MIRELIA.Common.DAL.Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then
                _dBScheduleJobTable = New MIRELIA.Common.DAL.Silos.DBScheduleJobTable.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduleJobTable_IsInstantiated = True

            Return _dBScheduleJobTable
        End Get
    End Property

#End Region

#Region " DBScheduler "

    ''' <summary>
    ''' False until DBScheduler has been read on this instance.
    ''' </summary>
    Public ReadOnly Property DBScheduler_IsInstantiated As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBScheduler API is created lazily, and later reads return the same reference.
    ''' </summary>
    Public ReadOnly Property DBScheduler As MIRELIA.Common.DAL.Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then
                _dBScheduler = New MIRELIA.Common.DAL.Silos.DBScheduler.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduler_IsInstantiated = True

            Return _dBScheduler
        End Get
    End Property

#End Region

#Region " DBScheduler_List "

    ''' <summary>
    ''' True once DBScheduler_List has been accessed.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List_IsInstantiated As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBScheduler_List is cached in its own field and does not cause DBScheduler to be
    ''' constructed.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List As MIRELIA.Common.DAL.Silos.DBScheduler_List.API
        Get
            If _dBScheduler_List Is Nothing Then
                _dBScheduler_List = New MIRELIA.Common.DAL.Silos.DBScheduler_List.API(DBConnection.AppDbCredentials)
            End If

            _dBScheduler_List_IsInstantiated = True

            Return _dBScheduler_List
        End Get
    End Property

#End Region

#Region " DBSecurityGroup "

    ''' <summary>
    ''' Reports whether DBSecurityGroup has been read, without constructing it.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup_IsInstantiated As Boolean
        Get
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the DBSecurityGroup API from the application credentials, and every
    ''' later read reuses it.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup As MIRELIA.Common.DAL.Silos.DBSecurityGroup.API
        Get
            If _dBSecurityGroup Is Nothing Then
                _dBSecurityGroup = New MIRELIA.Common.DAL.Silos.DBSecurityGroup.API(DBConnection.AppDbCredentials)
            End If

            _dBSecurityGroup_IsInstantiated = True

            Return _dBSecurityGroup
        End Get
    End Property

#End Region

#Region " DBUser "

    ''' <summary>
    ''' Tracks the DBUser silo only. Each of the many DBUser_ silos below has a separate flag.
    ''' </summary>
    Public ReadOnly Property DBUser_IsInstantiated As Boolean
        Get
            Return _dBUser_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser API is created on first access. Reading any DBUser_ property leaves this one
    ''' unconstructed.
    ''' </summary>
    Public ReadOnly Property DBUser As MIRELIA.Common.DAL.Silos.DBUser.API
        Get
            If _dBUser Is Nothing Then
                _dBUser = New MIRELIA.Common.DAL.Silos.DBUser.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_IsInstantiated = True

            Return _dBUser
        End Get
    End Property

#End Region

#Region " DBUser_ByUserName "

    ''' <summary>
    ''' False until DBUser_ByUserName has been read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName_IsInstantiated As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser_ByUserName API is lazily constructed and returned as the same cached object on
    ''' every read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName As MIRELIA.Common.DAL.Silos.DBUser_ByUserName.API
        Get
            If _dBUser_ByUserName Is Nothing Then
                _dBUser_ByUserName = New MIRELIA.Common.DAL.Silos.DBUser_ByUserName.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_ByUserName_IsInstantiated = True

            Return _dBUser_ByUserName
        End Get
    End Property

#End Region

#Region " DBUser_CheckPassword "

    ''' <summary>
    ''' True after DBUser_CheckPassword has been accessed at least once.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One DBUser_CheckPassword API serves every caller on this AppDBService, because the getter
    ''' returns the stored reference after the first read.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword As MIRELIA.Common.DAL.Silos.DBUser_CheckPassword.API
        Get
            If _dBUser_CheckPassword Is Nothing Then
                _dBUser_CheckPassword = New MIRELIA.Common.DAL.Silos.DBUser_CheckPassword.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_CheckPassword_IsInstantiated = True

            Return _dBUser_CheckPassword
        End Get
    End Property

#End Region

#Region " DBUser_ClearPasswordReset "

    ''' <summary>
    ''' Reports use of DBUser_ClearPasswordReset without instantiating it.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset_IsInstantiated As Boolean
        Get
            Return _dBUser_ClearPasswordReset_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the DBUser_ClearPasswordReset API, and later reads skip construction.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset As MIRELIA.Common.DAL.Silos.DBUser_ClearPasswordReset.API
        Get
            If _dBUser_ClearPasswordReset Is Nothing Then
                _dBUser_ClearPasswordReset = New MIRELIA.Common.DAL.Silos.DBUser_ClearPasswordReset.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_ClearPasswordReset_IsInstantiated = True

            Return _dBUser_ClearPasswordReset
        End Get
    End Property

#End Region

#Region " DBUser_DeleteIsNotVerified "

    ''' <summary>
    ''' False until DBUser_DeleteIsNotVerified has been read.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteIsNotVerified_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser_DeleteIsNotVerified API is built lazily with the credentials available at its
    ''' first access.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified As MIRELIA.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API
        Get
            If _dBUser_DeleteIsNotVerified Is Nothing Then
                _dBUser_DeleteIsNotVerified = New MIRELIA.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_DeleteIsNotVerified_IsInstantiated = True

            Return _dBUser_DeleteIsNotVerified
        End Get
    End Property

#End Region

#Region " DBUser_ForcedLogOut "

    ''' <summary>
    ''' True once DBUser_ForcedLogOut has been accessed.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOut_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBUser_ForcedLogOut and DBUser_ForcedLogOutDateTime are separate cached objects, each
    ''' created on its own first read.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut As MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOut.API
        Get
            If _dBUser_ForcedLogOut Is Nothing Then
                _dBUser_ForcedLogOut = New MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOut.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_ForcedLogOut_IsInstantiated = True

            Return _dBUser_ForcedLogOut
        End Get
    End Property

#End Region

#Region " DBUser_ForcedLogOutDateTime "

    ''' <summary>
    ''' Reports use of DBUser_ForcedLogOutDateTime only.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOutDateTime_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser_ForcedLogOutDateTime API is lazily constructed and then reused.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime As MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API
        Get
            If _dBUser_ForcedLogOutDateTime Is Nothing Then
                _dBUser_ForcedLogOutDateTime = New MIRELIA.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_ForcedLogOutDateTime_IsInstantiated = True

            Return _dBUser_ForcedLogOutDateTime
        End Get
    End Property

#End Region

#Region " DBUser_IsAllPasswordResetEmailPending "

    ''' <summary>
    ''' False until DBUser_IsAllPasswordResetEmailPending has been read.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates this API from the credentials, and every later read returns that
    ''' stored instance.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API
        Get
            If _dBUser_IsAllPasswordResetEmailPending Is Nothing Then
                _dBUser_IsAllPasswordResetEmailPending = New MIRELIA.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True

            Return _dBUser_IsAllPasswordResetEmailPending
        End Get
    End Property

#End Region

#Region " DBUser_IsTwoFactorEmailPending "

    ''' <summary>
    ''' True after DBUser_IsTwoFactorEmailPending has been accessed.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTwoFactorEmailPending_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser_IsTwoFactorEmailPending API is cached in its own field and built only when this
    ''' property is first read.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsTwoFactorEmailPending.API
        Get
            If _dBUser_IsTwoFactorEmailPending Is Nothing Then
                _dBUser_IsTwoFactorEmailPending = New MIRELIA.Common.DAL.Silos.DBUser_IsTwoFactorEmailPending.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_IsTwoFactorEmailPending_IsInstantiated = True

            Return _dBUser_IsTwoFactorEmailPending
        End Get
    End Property

#End Region

#Region " DBUser_IsVerifyEmailPending "

    ''' <summary>
    ''' Reports whether DBUser_IsVerifyEmailPending has been read, without creating it.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerifyEmailPending_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built and reused, like the other DBUser_ accessors. A failed constructor leaves the
    ''' flag False.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending As MIRELIA.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API
        Get
            If _dBUser_IsVerifyEmailPending Is Nothing Then
                _dBUser_IsVerifyEmailPending = New MIRELIA.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_IsVerifyEmailPending_IsInstantiated = True

            Return _dBUser_IsVerifyEmailPending
        End Get
    End Property

#End Region

#Region " DBUser_List "

    ''' <summary>
    ''' False until DBUser_List has been read on this instance.
    ''' </summary>
    Public ReadOnly Property DBUser_List_IsInstantiated As Boolean
        Get
            Return _dBUser_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The DBUser_List API is constructed on first access and returned unchanged afterward.
    ''' </summary>
    Public ReadOnly Property DBUser_List As MIRELIA.Common.DAL.Silos.DBUser_List.API
        Get
            If _dBUser_List Is Nothing Then
                _dBUser_List = New MIRELIA.Common.DAL.Silos.DBUser_List.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_List_IsInstantiated = True

            Return _dBUser_List
        End Get
    End Property

#End Region

#Region " DBUser_Options "

    ''' <summary>
    ''' True once DBUser_Options has been accessed.
    ''' </summary>
    Public ReadOnly Property DBUser_Options_IsInstantiated As Boolean
        Get
            Return _dBUser_Options_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBUser_Options is created lazily from the application credentials and cached for this
    ''' AppDBService.
    ''' </summary>
    Public ReadOnly Property DBUser_Options As MIRELIA.Common.DAL.Silos.DBUser_Options.API
        Get
            If _dBUser_Options Is Nothing Then
                _dBUser_Options = New MIRELIA.Common.DAL.Silos.DBUser_Options.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_Options_IsInstantiated = True

            Return _dBUser_Options
        End Get
    End Property

#End Region

#Region " DBUser_PasswordResetEmailSent "

    ''' <summary>
    ''' Reports use of DBUser_PasswordResetEmailSent without constructing it.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetEmailSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the DBUser_PasswordResetEmailSent API, and later reads return the same
    ''' object.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API
        Get
            If _dBUser_PasswordResetEmailSent Is Nothing Then
                _dBUser_PasswordResetEmailSent = New MIRELIA.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_PasswordResetEmailSent_IsInstantiated = True

            Return _dBUser_PasswordResetEmailSent
        End Get
    End Property

#End Region

#Region " DBUser_PasswordResetRequest "

    ''' <summary>
    ''' False until DBUser_PasswordResetRequest has been read.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequest_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' DBUser_PasswordResetRequest is independent of DBUser_PasswordResetRequestAll. Reading one
    ''' does not create or flag the other.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequest.API
        Get
            If _dBUser_PasswordResetRequest Is Nothing Then
                _dBUser_PasswordResetRequest = New MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_PasswordResetRequest_IsInstantiated = True

            Return _dBUser_PasswordResetRequest
        End Get
    End Property

#End Region

#Region " DBUser_PasswordResetRequestAll "

    ''' <summary>
    ''' True once DBUser_PasswordResetRequestAll has been accessed through its getter.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequestAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' This is the last silo pair in this part of AppDBService. Like the others, it constructs its
    ''' API once, sets its flag and returns the cached object on every read.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll As MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API
        Get
            If _dBUser_PasswordResetRequestAll Is Nothing Then
                _dBUser_PasswordResetRequestAll = New MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API(DBConnection.AppDbCredentials)
            End If

            _dBUser_PasswordResetRequestAll_IsInstantiated = True

            Return _dBUser_PasswordResetRequestAll
        End Get
    End Property

#End Region

#End Region

End Class
