Imports MIRELIA.Common.DAL.Silos

Partial Public Class AppDBService

 ''' <summary>
 ''' Each property below gives out one API object per AppDBService instance. The object is built on
 ''' the first get from DBConnection.AppDbCredentials and reused on every later get. The matching
 ''' _IsInstantiated property reports whether that getter has been read.
 ''' </summary>
 Public ReadOnly Property JobStatus() As MIRELIA.Common.DAL.Silos.JobStatus.API
  Get
   ' Create the API class instance if required.
   If (_jobStatus Is Nothing) Then
    ' The credentials are passed only here, at creation. Later gets return the stored object
    ' without passing them again. If the constructor throws, _jobStatus stays Nothing and the flag
    ' below is never reached, so the next get tries again.
    _jobStatus = New MIRELIA.Common.DAL.Silos.JobStatus.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   ' This is set on every get, outside the If. So the flag means a caller has read the object, not
   ' just that this call created it. It is reached only after construction has succeeded.
   _jobStatus_IsInstantiated = True
   Return _jobStatus
  End Get
 End Property

 ''' <summary>
 ''' Reading this never creates JobType. It stays False until the JobType getter runs, so checking
 ''' it does not mark the object as used. No shown code sets it back to False.
 ''' </summary>
 Public ReadOnly Property JobType_IsInstantiated() As Boolean
  Get
   Return _jobType_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared JobType.API.
 ''' </summary>
 Public ReadOnly Property JobType() As MIRELIA.Common.DAL.Silos.JobType.API
  Get
   ' Create the API class instance if required.
   If (_jobType Is Nothing) Then
    _jobType = New MIRELIA.Common.DAL.Silos.JobType.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _jobType_IsInstantiated = True
   Return _jobType
  End Get
 End Property

 ''' <summary>
 ''' Like the other _IsInstantiated properties, this only reads the flag and creates nothing.
 ''' </summary>
 Public ReadOnly Property LocalDateTime_IsInstantiated() As Boolean
  Get
   Return _localDateTime_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' LocalDateTime.API.
 ''' </summary>
 Public ReadOnly Property LocalDateTime() As MIRELIA.Common.DAL.Silos.LocalDateTime.API
  Get
   ' Create the API class instance if required.
   If (_localDateTime Is Nothing) Then
    _localDateTime = New MIRELIA.Common.DAL.Silos.LocalDateTime.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _localDateTime_IsInstantiated = True
   Return _localDateTime
  End Get
 End Property

 Public ReadOnly Property Login_IsInstantiated() As Boolean
  Get
   Return _login_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Login.API.
 ''' </summary>
 Public ReadOnly Property Login() As MIRELIA.Common.DAL.Silos.Login.API
  Get
   ' Create the API class instance if required.
   If (_login Is Nothing) Then
    _login = New MIRELIA.Common.DAL.Silos.Login.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _login_IsInstantiated = True
   Return _login
  End Get
 End Property

 Public ReadOnly Property LoginSession_IsInstantiated() As Boolean
  Get
   Return _loginSession_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' LoginSession.API.
 ''' </summary>
 Public ReadOnly Property LoginSession() As MIRELIA.Common.DAL.Silos.LoginSession.API
  Get
   ' Create the API class instance if required.
   If (_loginSession Is Nothing) Then
    _loginSession = New MIRELIA.Common.DAL.Silos.LoginSession.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _loginSession_IsInstantiated = True
   Return _loginSession
  End Get
 End Property

 Public ReadOnly Property LoginSession_Overnight_IsInstantiated() As Boolean
  Get
   Return _loginSession_Overnight_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' This is a separate object from LoginSession, with its own field and flag. Reading one does not
 ''' create or flag the other.
 ''' </summary>
 Public ReadOnly Property LoginSession_Overnight() As MIRELIA.Common.DAL.Silos.LoginSession_Overnight.API
  Get
   ' Create the API class instance if required.
   If (_loginSession_Overnight Is Nothing) Then
    _loginSession_Overnight = New MIRELIA.Common.DAL.Silos.LoginSession_Overnight.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _loginSession_Overnight_IsInstantiated = True
   Return _loginSession_Overnight
  End Get
 End Property

 Public ReadOnly Property Machine_IsInstantiated() As Boolean
  Get
   Return _machine_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Machine.API.
 ''' </summary>
 Public ReadOnly Property Machine() As MIRELIA.Common.DAL.Silos.Machine.API
  Get
   ' Create the API class instance if required.
   If (_machine Is Nothing) Then
    _machine = New MIRELIA.Common.DAL.Silos.Machine.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machine_IsInstantiated = True
   Return _machine
  End Get
 End Property

 Public ReadOnly Property Machine_List_IsInstantiated() As Boolean
  Get
   Return _machine_List_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from Machine, with its own field and flag. Reading Machine does not mark this as used.
 ''' </summary>
 Public ReadOnly Property Machine_List() As MIRELIA.Common.DAL.Silos.Machine_List.API
  Get
   ' Create the API class instance if required.
   If (_machine_List Is Nothing) Then
    _machine_List = New MIRELIA.Common.DAL.Silos.Machine_List.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machine_List_IsInstantiated = True
   Return _machine_List
  End Get
 End Property

 Public ReadOnly Property Machine_SimpleList_IsInstantiated() As Boolean
  Get
   Return _machine_SimpleList_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' Machine_SimpleList.API.
 ''' </summary>
 Public ReadOnly Property Machine_SimpleList() As MIRELIA.Common.DAL.Silos.Machine_SimpleList.API
  Get
   ' Create the API class instance if required.
   If (_machine_SimpleList Is Nothing) Then
    _machine_SimpleList = New MIRELIA.Common.DAL.Silos.Machine_SimpleList.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machine_SimpleList_IsInstantiated = True
   Return _machine_SimpleList
  End Get
 End Property

 Public ReadOnly Property Machine_Transfer_IsInstantiated() As Boolean
  Get
   Return _machine_Transfer_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' Machine_Transfer.API.
 ''' </summary>
 Public ReadOnly Property Machine_Transfer() As MIRELIA.Common.DAL.Silos.Machine_Transfer.API
  Get
   ' Create the API class instance if required.
   If (_machine_Transfer Is Nothing) Then
    _machine_Transfer = New MIRELIA.Common.DAL.Silos.Machine_Transfer.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machine_Transfer_IsInstantiated = True
   Return _machine_Transfer
  End Get
 End Property

 Public ReadOnly Property MachineControlSystem_IsInstantiated() As Boolean
  Get
   Return _machineControlSystem_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineControlSystem.API.
 ''' </summary>
 Public ReadOnly Property MachineControlSystem() As MIRELIA.Common.DAL.Silos.MachineControlSystem.API
  Get
   ' Create the API class instance if required.
   If (_machineControlSystem Is Nothing) Then
    _machineControlSystem = New MIRELIA.Common.DAL.Silos.MachineControlSystem.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineControlSystem_IsInstantiated = True
   Return _machineControlSystem
  End Get
 End Property

 Public ReadOnly Property MachineControlSystem_MergeDuplicate_IsInstantiated() As Boolean
  Get
   Return _machineControlSystem_MergeDuplicate_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from MachineControlSystem, with its own field and flag.
 ''' </summary>
 Public ReadOnly Property MachineControlSystem_MergeDuplicate() As MIRELIA.Common.DAL.Silos.MachineControlSystem_MergeDuplicate.API
  Get
   ' Create the API class instance if required.
   If (_machineControlSystem_MergeDuplicate Is Nothing) Then
    _machineControlSystem_MergeDuplicate = New MIRELIA.Common.DAL.Silos.MachineControlSystem_MergeDuplicate.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineControlSystem_MergeDuplicate_IsInstantiated = True
   Return _machineControlSystem_MergeDuplicate
  End Get
 End Property

 Public ReadOnly Property MachineInstallation_IsInstantiated() As Boolean
  Get
   Return _machineInstallation_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineInstallation.API.
 ''' </summary>
 Public ReadOnly Property MachineInstallation() As MIRELIA.Common.DAL.Silos.MachineInstallation.API
  Get
   ' Create the API class instance if required.
   If (_machineInstallation Is Nothing) Then
    _machineInstallation = New MIRELIA.Common.DAL.Silos.MachineInstallation.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineInstallation_IsInstantiated = True
   Return _machineInstallation
  End Get
 End Property

 Public ReadOnly Property MachineInstallationDetails_IsInstantiated() As Boolean
  Get
   Return _machineInstallationDetails_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineInstallationDetails.API.
 ''' </summary>
 Public ReadOnly Property MachineInstallationDetails() As MIRELIA.Common.DAL.Silos.MachineInstallationDetails.API
  Get
   ' Create the API class instance if required.
   If (_machineInstallationDetails Is Nothing) Then
    _machineInstallationDetails = New MIRELIA.Common.DAL.Silos.MachineInstallationDetails.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineInstallationDetails_IsInstantiated = True
   Return _machineInstallationDetails
  End Get
 End Property

 Public ReadOnly Property MachineIssue_IsInstantiated() As Boolean
  Get
   Return _machineIssue_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineIssue.API.
 ''' </summary>
 Public ReadOnly Property MachineIssue() As MIRELIA.Common.DAL.Silos.MachineIssue.API
  Get
   ' Create the API class instance if required.
   If (_machineIssue Is Nothing) Then
    _machineIssue = New MIRELIA.Common.DAL.Silos.MachineIssue.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineIssue_IsInstantiated = True
   Return _machineIssue
  End Get
 End Property

 Public ReadOnly Property MachineModel_IsInstantiated() As Boolean
  Get
   Return _machineModel_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineModel.API.
 ''' </summary>
 Public ReadOnly Property MachineModel() As MIRELIA.Common.DAL.Silos.MachineModel.API
  Get
   ' Create the API class instance if required.
   If (_machineModel Is Nothing) Then
    _machineModel = New MIRELIA.Common.DAL.Silos.MachineModel.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineModel_IsInstantiated = True
   Return _machineModel
  End Get
 End Property

 Public ReadOnly Property MachineModel_MergeDuplicate_IsInstantiated() As Boolean
  Get
   Return _machineModel_MergeDuplicate_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from MachineModel, with its own field and flag.
 ''' </summary>
 Public ReadOnly Property MachineModel_MergeDuplicate() As MIRELIA.Common.DAL.Silos.MachineModel_MergeDuplicate.API
  Get
   ' Create the API class instance if required.
   If (_machineModel_MergeDuplicate Is Nothing) Then
    _machineModel_MergeDuplicate = New MIRELIA.Common.DAL.Silos.MachineModel_MergeDuplicate.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineModel_MergeDuplicate_IsInstantiated = True
   Return _machineModel_MergeDuplicate
  End Get
 End Property

 Public ReadOnly Property MachineRange_IsInstantiated() As Boolean
  Get
   Return _machineRange_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' MachineRange.API.
 ''' </summary>
 Public ReadOnly Property MachineRange() As MIRELIA.Common.DAL.Silos.MachineRange.API
  Get
   ' Create the API class instance if required.
   If (_machineRange Is Nothing) Then
    _machineRange = New MIRELIA.Common.DAL.Silos.MachineRange.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineRange_IsInstantiated = True
   Return _machineRange
  End Get
 End Property

 Public ReadOnly Property MachineRange_MergeDuplicate_IsInstantiated() As Boolean
  Get
   Return _machineRange_MergeDuplicate_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from MachineRange, with its own field and flag.
 ''' </summary>
 Public ReadOnly Property MachineRange_MergeDuplicate() As MIRELIA.Common.DAL.Silos.MachineRange_MergeDuplicate.API
  Get
   ' Create the API class instance if required.
   If (_machineRange_MergeDuplicate Is Nothing) Then
    _machineRange_MergeDuplicate = New MIRELIA.Common.DAL.Silos.MachineRange_MergeDuplicate.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _machineRange_MergeDuplicate_IsInstantiated = True
   Return _machineRange_MergeDuplicate
  End Get
 End Property

 Public ReadOnly Property OrderStatus_IsInstantiated() As Boolean
  Get
   Return _orderStatus_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared OrderStatus.API.
 ''' </summary>
 Public ReadOnly Property OrderStatus() As MIRELIA.Common.DAL.Silos.OrderStatus.API
  Get
   ' Create the API class instance if required.
   If (_orderStatus Is Nothing) Then
    _orderStatus = New MIRELIA.Common.DAL.Silos.OrderStatus.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _orderStatus_IsInstantiated = True
   Return _orderStatus
  End Get
 End Property

 Public ReadOnly Property OrderType_IsInstantiated() As Boolean
  Get
   Return _orderType_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared OrderType.API.
 ''' </summary>
 Public ReadOnly Property OrderType() As MIRELIA.Common.DAL.Silos.OrderType.API
  Get
   ' Create the API class instance if required.
   If (_orderType Is Nothing) Then
    _orderType = New MIRELIA.Common.DAL.Silos.OrderType.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _orderType_IsInstantiated = True
   Return _orderType
  End Get
 End Property

 Public ReadOnly Property Overnight_IsInstantiated() As Boolean
  Get
   Return _overnight_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Overnight.API.
 ''' </summary>
 Public ReadOnly Property Overnight() As MIRELIA.Common.DAL.Silos.Overnight.API
  Get
   ' Create the API class instance if required.
   If (_overnight Is Nothing) Then
    _overnight = New MIRELIA.Common.DAL.Silos.Overnight.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _overnight_IsInstantiated = True
   Return _overnight
  End Get
 End Property

 Public ReadOnly Property Part_IsInstantiated() As Boolean
  Get
   Return _part_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Part.API.
 ''' </summary>
 Public ReadOnly Property Part() As MIRELIA.Common.DAL.Silos.Part.API
  Get
   ' Create the API class instance if required.
   If (_part Is Nothing) Then
    _part = New MIRELIA.Common.DAL.Silos.Part.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _part_IsInstantiated = True
   Return _part
  End Get
 End Property

 Public ReadOnly Property Part_List_IsInstantiated() As Boolean
  Get
   Return _part_List_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Part_List.API.
 ''' </summary>
 Public ReadOnly Property Part_List() As MIRELIA.Common.DAL.Silos.Part_List.API
  Get
   ' Create the API class instance if required.
   If (_part_List Is Nothing) Then
    _part_List = New MIRELIA.Common.DAL.Silos.Part_List.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _part_List_IsInstantiated = True
   Return _part_List
  End Get
 End Property

 Public ReadOnly Property Part_Search_IsInstantiated() As Boolean
  Get
   Return _part_Search_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Part_Search.API.
 ''' </summary>
 Public ReadOnly Property Part_Search() As MIRELIA.Common.DAL.Silos.Part_Search.API
  Get
   ' Create the API class instance if required.
   If (_part_Search Is Nothing) Then
    _part_Search = New MIRELIA.Common.DAL.Silos.Part_Search.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _part_Search_IsInstantiated = True
   Return _part_Search
  End Get
 End Property

 Public ReadOnly Property Permissions_IsInstantiated() As Boolean
  Get
   Return _permissions_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Permissions.API.
 ''' </summary>
 Public ReadOnly Property Permissions() As MIRELIA.Common.DAL.Silos.Permissions.API
  Get
   ' Create the API class instance if required.
   If (_permissions Is Nothing) Then
    _permissions = New MIRELIA.Common.DAL.Silos.Permissions.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _permissions_IsInstantiated = True
   Return _permissions
  End Get
 End Property

 Public ReadOnly Property Permissions_Web_IsInstantiated() As Boolean
  Get
   Return _permissions_Web_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from Permissions, with its own field and flag.
 ''' </summary>
 Public ReadOnly Property Permissions_Web() As MIRELIA.Common.DAL.Silos.Permissions_Web.API
  Get
   ' Create the API class instance if required.
   If (_permissions_Web Is Nothing) Then
    _permissions_Web = New MIRELIA.Common.DAL.Silos.Permissions_Web.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _permissions_Web_IsInstantiated = True
   Return _permissions_Web
  End Get
 End Property

 Public ReadOnly Property PermissionType_IsInstantiated() As Boolean
  Get
   Return _permissionType_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' PermissionType.API.
 ''' </summary>
 Public ReadOnly Property PermissionType() As MIRELIA.Common.DAL.Silos.PermissionType.API
  Get
   ' Create the API class instance if required.
   If (_permissionType Is Nothing) Then
    _permissionType = New MIRELIA.Common.DAL.Silos.PermissionType.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _permissionType_IsInstantiated = True
   Return _permissionType
  End Get
 End Property

 Public ReadOnly Property PMAction_Update_IsInstantiated() As Boolean
  Get
   Return _pMAction_Update_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' PMAction_Update.API.
 ''' </summary>
 Public ReadOnly Property PMAction_Update() As MIRELIA.Common.DAL.Silos.PMAction_Update.API
  Get
   ' Create the API class instance if required.
   If (_pMAction_Update Is Nothing) Then
    _pMAction_Update = New MIRELIA.Common.DAL.Silos.PMAction_Update.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _pMAction_Update_IsInstantiated = True
   Return _pMAction_Update
  End Get
 End Property

 Public ReadOnly Property PMActionType_IsInstantiated() As Boolean
  Get
   Return _pMActionType_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' PMActionType.API.
 ''' </summary>
 Public ReadOnly Property PMActionType() As MIRELIA.Common.DAL.Silos.PMActionType.API
  Get
   ' Create the API class instance if required.
   If (_pMActionType Is Nothing) Then
    _pMActionType = New MIRELIA.Common.DAL.Silos.PMActionType.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _pMActionType_IsInstantiated = True
   Return _pMActionType
  End Get
 End Property

 Public ReadOnly Property PMSection_IsInstantiated() As Boolean
  Get
   Return _pMSection_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared PMSection.API.
 ''' </summary>
 Public ReadOnly Property PMSection() As MIRELIA.Common.DAL.Silos.PMSection.API
  Get
   ' Create the API class instance if required.
   If (_pMSection Is Nothing) Then
    _pMSection = New MIRELIA.Common.DAL.Silos.PMSection.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _pMSection_IsInstantiated = True
   Return _pMSection
  End Get
 End Property

 Public ReadOnly Property RefreshIndexes_IsInstantiated() As Boolean
  Get
   Return _refreshIndexes_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' RefreshIndexes.API.
 ''' </summary>
 Public ReadOnly Property RefreshIndexes() As MIRELIA.Common.DAL.Silos.RefreshIndexes.API
  Get
   ' Create the API class instance if required.
   If (_refreshIndexes Is Nothing) Then
    _refreshIndexes = New MIRELIA.Common.DAL.Silos.RefreshIndexes.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _refreshIndexes_IsInstantiated = True
   Return _refreshIndexes
  End Get
 End Property

 Public ReadOnly Property RefreshViews_IsInstantiated() As Boolean
  Get
   Return _refreshViews_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' RefreshViews.API.
 ''' </summary>
 Public ReadOnly Property RefreshViews() As MIRELIA.Common.DAL.Silos.RefreshViews.API
  Get
   ' Create the API class instance if required.
   If (_refreshViews Is Nothing) Then
    _refreshViews = New MIRELIA.Common.DAL.Silos.RefreshViews.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _refreshViews_IsInstantiated = True
   Return _refreshViews
  End Get
 End Property

 Public ReadOnly Property Region_IsInstantiated() As Boolean
  Get
   Return _region_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Region.API.
 ''' </summary>
 Public ReadOnly Property Region() As MIRELIA.Common.DAL.Silos.Region.API
  Get
   ' Create the API class instance if required.
   If (_region Is Nothing) Then
    _region = New MIRELIA.Common.DAL.Silos.Region.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _region_IsInstantiated = True
   Return _region
  End Get
 End Property

 Public ReadOnly Property RemoteServer_IsInstantiated() As Boolean
  Get
   Return _remoteServer_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' RemoteServer.API.
 ''' </summary>
 Public ReadOnly Property RemoteServer() As MIRELIA.Common.DAL.Silos.RemoteServer.API
  Get
   ' Create the API class instance if required.
   If (_remoteServer Is Nothing) Then
    _remoteServer = New MIRELIA.Common.DAL.Silos.RemoteServer.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _remoteServer_IsInstantiated = True
   Return _remoteServer
  End Get
 End Property

 Public ReadOnly Property RemoteServer_UpdateScript_IsInstantiated() As Boolean
  Get
   Return _remoteServer_UpdateScript_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Separate from RemoteServer, with its own field and flag.
 ''' </summary>
 Public ReadOnly Property RemoteServer_UpdateScript() As MIRELIA.Common.DAL.Silos.RemoteServer_UpdateScript.API
  Get
   ' Create the API class instance if required.
   If (_remoteServer_UpdateScript Is Nothing) Then
    _remoteServer_UpdateScript = New MIRELIA.Common.DAL.Silos.RemoteServer_UpdateScript.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _remoteServer_UpdateScript_IsInstantiated = True
   Return _remoteServer_UpdateScript
  End Get
 End Property

 Public ReadOnly Property RemoteServerType_IsInstantiated() As Boolean
  Get
   Return _remoteServerType_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' RemoteServerType.API.
 ''' </summary>
 Public ReadOnly Property RemoteServerType() As MIRELIA.Common.DAL.Silos.RemoteServerType.API
  Get
   ' Create the API class instance if required.
   If (_remoteServerType Is Nothing) Then
    _remoteServerType = New MIRELIA.Common.DAL.Silos.RemoteServerType.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _remoteServerType_IsInstantiated = True
   Return _remoteServerType
  End Get
 End Property

 Public ReadOnly Property RevokeAndGrant_IsInstantiated() As Boolean
  Get
   Return _revokeAndGrant_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' RevokeAndGrant.API.
 ''' </summary>
 Public ReadOnly Property RevokeAndGrant() As MIRELIA.Common.DAL.Silos.RevokeAndGrant.API
  Get
   ' Create the API class instance if required.
   If (_revokeAndGrant Is Nothing) Then
    _revokeAndGrant = New MIRELIA.Common.DAL.Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _revokeAndGrant_IsInstantiated = True
   Return _revokeAndGrant
  End Get
 End Property

 Public ReadOnly Property SalesOrder_IsInstantiated() As Boolean
  Get
   Return _salesOrder_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared SalesOrder.API.
 ''' Each SalesOrder_ property below has its own field and flag.
 ''' </summary>
 Public ReadOnly Property SalesOrder() As MIRELIA.Common.DAL.Silos.SalesOrder.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder Is Nothing) Then
    _salesOrder = New MIRELIA.Common.DAL.Silos.SalesOrder.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_IsInstantiated = True
   Return _salesOrder
  End Get
 End Property

 Public ReadOnly Property SalesOrder_CalcTotals_IsInstantiated() As Boolean
  Get
   Return _salesOrder_CalcTotals_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_CalcTotals.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_CalcTotals() As MIRELIA.Common.DAL.Silos.SalesOrder_CalcTotals.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_CalcTotals Is Nothing) Then
    _salesOrder_CalcTotals = New MIRELIA.Common.DAL.Silos.SalesOrder_CalcTotals.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_CalcTotals_IsInstantiated = True
   Return _salesOrder_CalcTotals
  End Get
 End Property

 Public ReadOnly Property SalesOrder_Cancel_IsInstantiated() As Boolean
  Get
   Return _salesOrder_Cancel_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_Cancel.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_Cancel() As MIRELIA.Common.DAL.Silos.SalesOrder_Cancel.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_Cancel Is Nothing) Then
    _salesOrder_Cancel = New MIRELIA.Common.DAL.Silos.SalesOrder_Cancel.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_Cancel_IsInstantiated = True
   Return _salesOrder_Cancel
  End Get
 End Property

 Public ReadOnly Property SalesOrder_Confirm_IsInstantiated() As Boolean
  Get
   Return _salesOrder_Confirm_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_Confirm.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_Confirm() As MIRELIA.Common.DAL.Silos.SalesOrder_Confirm.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_Confirm Is Nothing) Then
    _salesOrder_Confirm = New MIRELIA.Common.DAL.Silos.SalesOrder_Confirm.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_Confirm_IsInstantiated = True
   Return _salesOrder_Confirm
  End Get
 End Property

 Public ReadOnly Property SalesOrder_List_IsInstantiated() As Boolean
  Get
   Return _salesOrder_List_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_List.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_List() As MIRELIA.Common.DAL.Silos.SalesOrder_List.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_List Is Nothing) Then
    _salesOrder_List = New MIRELIA.Common.DAL.Silos.SalesOrder_List.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_List_IsInstantiated = True
   Return _salesOrder_List
  End Get
 End Property

 Public ReadOnly Property SalesOrder_Quotation_IsInstantiated() As Boolean
  Get
   Return _salesOrder_Quotation_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_Quotation.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_Quotation() As MIRELIA.Common.DAL.Silos.SalesOrder_Quotation.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_Quotation Is Nothing) Then
    _salesOrder_Quotation = New MIRELIA.Common.DAL.Silos.SalesOrder_Quotation.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_Quotation_IsInstantiated = True
   Return _salesOrder_Quotation
  End Get
 End Property

 Public ReadOnly Property SalesOrder_ReOpen_IsInstantiated() As Boolean
  Get
   Return _salesOrder_ReOpen_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_ReOpen.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_ReOpen() As MIRELIA.Common.DAL.Silos.SalesOrder_ReOpen.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_ReOpen Is Nothing) Then
    _salesOrder_ReOpen = New MIRELIA.Common.DAL.Silos.SalesOrder_ReOpen.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_ReOpen_IsInstantiated = True
   Return _salesOrder_ReOpen
  End Get
 End Property

 Public ReadOnly Property SalesOrder_Requisition_IsInstantiated() As Boolean
  Get
   Return _salesOrder_Requisition_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrder_Requisition.API.
 ''' </summary>
 Public ReadOnly Property SalesOrder_Requisition() As MIRELIA.Common.DAL.Silos.SalesOrder_Requisition.API
  Get
   ' Create the API class instance if required.
   If (_salesOrder_Requisition Is Nothing) Then
    _salesOrder_Requisition = New MIRELIA.Common.DAL.Silos.SalesOrder_Requisition.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrder_Requisition_IsInstantiated = True
   Return _salesOrder_Requisition
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine.API. Each SalesOrderLine_ property below has its own field and flag.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine() As MIRELIA.Common.DAL.Silos.SalesOrderLine.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine Is Nothing) Then
    _salesOrderLine = New MIRELIA.Common.DAL.Silos.SalesOrderLine.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_IsInstantiated = True
   Return _salesOrderLine
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_AncillaryList_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_AncillaryList_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine_AncillaryList.API.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine_AncillaryList() As MIRELIA.Common.DAL.Silos.SalesOrderLine_AncillaryList.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine_AncillaryList Is Nothing) Then
    _salesOrderLine_AncillaryList = New MIRELIA.Common.DAL.Silos.SalesOrderLine_AncillaryList.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_AncillaryList_IsInstantiated = True
   Return _salesOrderLine_AncillaryList
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_GridList_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_GridList_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine_GridList.API.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine_GridList() As MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine_GridList Is Nothing) Then
    _salesOrderLine_GridList = New MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_GridList_IsInstantiated = True
   Return _salesOrderLine_GridList
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_List_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_List_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine_List.API.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine_List() As MIRELIA.Common.DAL.Silos.SalesOrderLine_List.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine_List Is Nothing) Then
    _salesOrderLine_List = New MIRELIA.Common.DAL.Silos.SalesOrderLine_List.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_List_IsInstantiated = True
   Return _salesOrderLine_List
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_Machine_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_Machine_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine_Machine.API.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine_Machine() As MIRELIA.Common.DAL.Silos.SalesOrderLine_Machine.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine_Machine Is Nothing) Then
    _salesOrderLine_Machine = New MIRELIA.Common.DAL.Silos.SalesOrderLine_Machine.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_Machine_IsInstantiated = True
   Return _salesOrderLine_Machine
  End Get
 End Property

 Public ReadOnly Property SalesOrderLine_SparePartList_IsInstantiated() As Boolean
  Get
   Return _salesOrderLine_SparePartList_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SalesOrderLine_SparePartList.API.
 ''' </summary>
 Public ReadOnly Property SalesOrderLine_SparePartList() As MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.API
  Get
   ' Create the API class instance if required.
   If (_salesOrderLine_SparePartList Is Nothing) Then
    _salesOrderLine_SparePartList = New MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _salesOrderLine_SparePartList_IsInstantiated = True
   Return _salesOrderLine_SparePartList
  End Get
 End Property

 Public ReadOnly Property SaleType_BySalesOrder_IsInstantiated() As Boolean
  Get
   Return _saleType_BySalesOrder_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SaleType_BySalesOrder.API.
 ''' </summary>
 Public ReadOnly Property SaleType_BySalesOrder() As MIRELIA.Common.DAL.Silos.SaleType_BySalesOrder.API
  Get
   ' Create the API class instance if required.
   If (_saleType_BySalesOrder Is Nothing) Then
    _saleType_BySalesOrder = New MIRELIA.Common.DAL.Silos.SaleType_BySalesOrder.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _saleType_BySalesOrder_IsInstantiated = True
   Return _saleType_BySalesOrder
  End Get
 End Property

 Public ReadOnly Property ServerEdition_IsInstantiated() As Boolean
  Get
   Return _serverEdition_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' ServerEdition.API.
 ''' </summary>
 Public ReadOnly Property ServerEdition() As MIRELIA.Common.DAL.Silos.ServerEdition.API
  Get
   ' Create the API class instance if required.
   If (_serverEdition Is Nothing) Then
    _serverEdition = New MIRELIA.Common.DAL.Silos.ServerEdition.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _serverEdition_IsInstantiated = True
   Return _serverEdition
  End Get
 End Property

 Public ReadOnly Property SQLRole_Invalid_IsInstantiated() As Boolean
  Get
   Return _sQLRole_Invalid_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SQLRole_Invalid.API.
 ''' </summary>
 Public ReadOnly Property SQLRole_Invalid() As MIRELIA.Common.DAL.Silos.SQLRole_Invalid.API
  Get
   ' Create the API class instance if required.
   If (_sQLRole_Invalid Is Nothing) Then
    _sQLRole_Invalid = New MIRELIA.Common.DAL.Silos.SQLRole_Invalid.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLRole_Invalid_IsInstantiated = True
   Return _sQLRole_Invalid
  End Get
 End Property

 Public ReadOnly Property SQLRoleAll_IsInstantiated() As Boolean
  Get
   Return _sQLRoleAll_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared SQLRoleAll.API.
 ''' </summary>
 Public ReadOnly Property SQLRoleAll() As MIRELIA.Common.DAL.Silos.SQLRoleAll.API
  Get
   ' Create the API class instance if required.
   If (_sQLRoleAll Is Nothing) Then
    _sQLRoleAll = New MIRELIA.Common.DAL.Silos.SQLRoleAll.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLRoleAll_IsInstantiated = True
   Return _sQLRoleAll
  End Get
 End Property

 Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated() As Boolean
  Get
   Return _sQLRoleMember_AddAll_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SQLRoleMember_AddAll.API.
 ''' </summary>
 Public ReadOnly Property SQLRoleMember_AddAll() As MIRELIA.Common.DAL.Silos.SQLRoleMember_AddAll.API
  Get
   ' Create the API class instance if required.
   If (_sQLRoleMember_AddAll Is Nothing) Then
    _sQLRoleMember_AddAll = New MIRELIA.Common.DAL.Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLRoleMember_AddAll_IsInstantiated = True
   Return _sQLRoleMember_AddAll
  End Get
 End Property

 Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated() As Boolean
  Get
   Return _sQLRoleMember_DropAll_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SQLRoleMember_DropAll.API.
 ''' </summary>
 Public ReadOnly Property SQLRoleMember_DropAll() As MIRELIA.Common.DAL.Silos.SQLRoleMember_DropAll.API
  Get
   ' Create the API class instance if required.
   If (_sQLRoleMember_DropAll Is Nothing) Then
    _sQLRoleMember_DropAll = New MIRELIA.Common.DAL.Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLRoleMember_DropAll_IsInstantiated = True
   Return _sQLRoleMember_DropAll
  End Get
 End Property

 Public ReadOnly Property SQLUser_Invalid_IsInstantiated() As Boolean
  Get
   Return _sQLUser_Invalid_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SQLUser_Invalid.API.
 ''' </summary>
 Public ReadOnly Property SQLUser_Invalid() As MIRELIA.Common.DAL.Silos.SQLUser_Invalid.API
  Get
   ' Create the API class instance if required.
   If (_sQLUser_Invalid Is Nothing) Then
    _sQLUser_Invalid = New MIRELIA.Common.DAL.Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLUser_Invalid_IsInstantiated = True
   Return _sQLUser_Invalid
  End Get
 End Property

 Public ReadOnly Property SQLUser_Missing_IsInstantiated() As Boolean
  Get
   Return _sQLUser_Missing_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' SQLUser_Missing.API.
 ''' </summary>
 Public ReadOnly Property SQLUser_Missing() As MIRELIA.Common.DAL.Silos.SQLUser_Missing.API
  Get
   ' Create the API class instance if required.
   If (_sQLUser_Missing Is Nothing) Then
    _sQLUser_Missing = New MIRELIA.Common.DAL.Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _sQLUser_Missing_IsInstantiated = True
   Return _sQLUser_Missing
  End Get
 End Property

 Public ReadOnly Property Supplier_IsInstantiated() As Boolean
  Get
   Return _supplier_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared Supplier.API.
 ''' </summary>
 Public ReadOnly Property Supplier() As MIRELIA.Common.DAL.Silos.Supplier.API
  Get
   ' Create the API class instance if required.
   If (_supplier Is Nothing) Then
    _supplier = New MIRELIA.Common.DAL.Silos.Supplier.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _supplier_IsInstantiated = True
   Return _supplier
  End Get
 End Property

 Public ReadOnly Property Supplier_List_IsInstantiated() As Boolean
  Get
   Return _supplier_List_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' Supplier_List.API.
 ''' </summary>
 Public ReadOnly Property Supplier_List() As MIRELIA.Common.DAL.Silos.Supplier_List.API
  Get
   ' Create the API class instance if required.
   If (_supplier_List Is Nothing) Then
    _supplier_List = New MIRELIA.Common.DAL.Silos.Supplier_List.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _supplier_List_IsInstantiated = True
   Return _supplier_List
  End Get
 End Property

 Public ReadOnly Property Supplier_Search_IsInstantiated() As Boolean
  Get
   Return _supplier_Search_IsInstantiated
  End Get
 End Property
 ''' <summary>
 ''' Same lazy creation and use flag as JobStatus. Every get returns the one shared
 ''' Supplier_Search.API.
 ''' </summary>
 Public ReadOnly Property Supplier_Search() As MIRELIA.Common.DAL.Silos.Supplier_Search.API
  Get
   ' Create the API class instance if required.
   If (_supplier_Search Is Nothing) Then
    _supplier_Search = New MIRELIA.Common.DAL.Silos.Supplier_Search.API(DBConnection.AppDbCredentials)
    ' Flag the DbType as instantiated so changes will be tracked.
   End If
   _supplier_Search_IsInstantiated = True
   Return _supplier_Search
  End Get
 End Property

 Public ReadOnly Property Supplier_SimpleList_IsInstantiated() As Boolean
  Get
   Return _supplier_SimpleList_IsInstantiated
  End Get
 End Property

End Class
