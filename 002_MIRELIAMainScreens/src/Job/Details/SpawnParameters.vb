' Carries spawn arguments for a job screen through the ISpawnParameters interface; assigning a
' JobID with a value also raises the HasSpawnCallValue flag.
Namespace Job.Details
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _JobID As Integer? = Nothing
    Property JobID As Integer?
        Get
            Return _JobID
        End Get
        Set(value As Integer?)
            _JobID = value
            ' Setting JobID back to Nothing leaves the flag as it was, so it stays True once any
            ' ID has been assigned.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
