' Carries an optional client and machine ID supplied when the editor opens; DataBinder applies
' them to a new issue on its first refresh. Assigning a value to either one sets
' HasSpawnCallValue, while assigning Nothing leaves the flag unchanged.
Namespace Issue.Editor

Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region " Declarations "

    Public Sub New()

    End Sub

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Nothing in this class sets this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _MachineID As Integer? = Nothing
    Public Property MachineID As Integer?
        Get
            Return _MachineID
        End Get
        Set(value As Integer?)
            _MachineID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class

End Namespace
