' Holds the optional machine control system ID passed when the editor is spawned, and flags
' through the interface property whether a spawn value was supplied.
Namespace MachineControlSystem_Merge.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _MachineControlSystemID As Integer? = Nothing
    Public Property MachineControlSystemID As Integer?
        Get
            Return _MachineControlSystemID
        End Get
        Set(ByVal Value As Integer?)
            _MachineControlSystemID = Value
            ' The flag only turns on here; assigning Nothing later leaves HasSpawnCallValue True.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
