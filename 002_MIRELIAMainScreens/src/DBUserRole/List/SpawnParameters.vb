Namespace DBUserRole.List
    ''' <summary>
    ''' Carries no spawn values for this list screen.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Both flags start False, so nothing the caller supplies or shows is taken when the list
        ''' opens.
        ''' </summary>
        Sub New()

            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False

        End Sub
    End Class
End Namespace
