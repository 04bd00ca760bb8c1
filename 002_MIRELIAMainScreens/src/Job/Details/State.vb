' Holds a fixed set of yes/no flags named for the screen mode, job status, job type, PM service
' kind and user role. The values are captured once and only read afterwards. All sixteen
' properties are read-only and can be set only through the single constructor, so a State never
' changes after it is created, and a new situation needs a new value. Being a structure, each
' assigned copy is independent.
Namespace Job.Details
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property ClosedOrComplete As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoEngineerUID As Boolean
    Public ReadOnly Property InterimPmService As Boolean
    Public ReadOnly Property IsNewPmService As Boolean
    Public ReadOnly Property IsNotNewPMService As Boolean
    Public ReadOnly Property JobStatusID_Assigned As Boolean
    Public ReadOnly Property JobStatusID_Closed As Boolean
    Public ReadOnly Property JobStatusID_InProgress As Boolean
    Public ReadOnly Property JobStatusID_Unassigned As Boolean
    Public ReadOnly Property JobTypeID_Demonstration As Boolean
    Public ReadOnly Property JobTypeID_Installation As Boolean
    Public ReadOnly Property JobTypeID_Service As Boolean
    Public ReadOnly Property NotAdminUser As Boolean
    Public ReadOnly Property ServiceNotSoftwareUpgrade As Boolean


    ''' <summary>
    ''' Copies each argument exactly as given, with no check that related flags agree, such as
    ''' IsNewPmService against IsNotNewPMService, or the four JobStatusID flags. The caller is
    ''' responsible for keeping them consistent. A default State built without arguments has every
    ''' flag False.
    ''' </summary>
    Public Sub New(
                  Add As Boolean,
                  ClosedOrComplete As Boolean,
                  Edit As Boolean,
                  HasNoEngineerUID As Boolean,
                  InterimPmService As Boolean,
                  IsNewPmService As Boolean,
                  IsNotNewPMService As Boolean,
                  JobStatusID_Assigned As Boolean,
                  JobStatusID_Closed As Boolean,
                  JobStatusID_InProgress As Boolean,
                  JobStatusID_Unassigned As Boolean,
                  JobTypeID_Demonstration As Boolean,
                  JobTypeID_Installation As Boolean,
                  JobTypeID_Service As Boolean,
                  NotAdminUser As Boolean,
                  ServiceNotSoftwareUpgrade As Boolean)

      ' Me. is required because each parameter has the same name as its property. Without it, the
      ' line would assign the parameter to itself and the property would stay False.
      Me.Add = Add
      Me.ClosedOrComplete = ClosedOrComplete
      Me.Edit = Edit
      Me.HasNoEngineerUID = HasNoEngineerUID
      Me.InterimPmService = InterimPmService
      Me.IsNewPmService = IsNewPmService
      Me.IsNotNewPMService = IsNotNewPMService
      Me.JobStatusID_Assigned = JobStatusID_Assigned
      Me.JobStatusID_Closed = JobStatusID_Closed
      Me.JobStatusID_InProgress = JobStatusID_InProgress
      Me.JobStatusID_Unassigned = JobStatusID_Unassigned
      Me.JobTypeID_Demonstration = JobTypeID_Demonstration
      Me.JobTypeID_Installation = JobTypeID_Installation
      Me.JobTypeID_Service = JobTypeID_Service
      Me.NotAdminUser = NotAdminUser
      Me.ServiceNotSoftwareUpgrade = ServiceNotSoftwareUpgrade

    End Sub

  End Structure
End Namespace
