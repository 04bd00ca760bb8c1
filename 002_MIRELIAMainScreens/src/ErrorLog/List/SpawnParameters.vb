Namespace ErrorLog.List
    ''' <summary>
    ''' No list-specific values. Initialise uses a new instance when given Nothing, and both flags
    ''' are then False.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class
End Namespace
