' Carries the optional MachineRangeID that the merge editor opens with, and flags whether such a
' value was supplied.
Namespace MachineRange_Merge.Editor
''' <summary>
''' Spawn arguments for opening the merge editor for one range.
''' </summary>
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _MachineRangeID As Integer? = Nothing
    Public Property MachineRangeID As Integer?
        Get
            Return _MachineRangeID
        End Get
        Set(ByVal Value As Integer?)
            _MachineRangeID = Value
            ' Only a value sets the flag. Assigning Nothing afterwards leaves HasSpawnCallValue
            ' True.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
