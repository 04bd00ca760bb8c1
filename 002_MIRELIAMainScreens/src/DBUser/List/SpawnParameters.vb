Namespace DBUser.List
    ''' <summary>
    ''' UserRoleID filters the list to one role's users, as the roles list's View Users opens it.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Public Property UserRoleID As Integer?

        Sub New()

            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False

        End Sub
    End Class
End Namespace
