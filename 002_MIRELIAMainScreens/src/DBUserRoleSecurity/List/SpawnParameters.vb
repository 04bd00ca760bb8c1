Namespace DBUserRoleSecurity.List
    ''' <summary>
    ''' UserRoleID filters the permissions to one role.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        ''' <summary>
        ''' UserRoleID is Nothing unless the caller sets it. RefreshMainFilters selects it in the
        ''' role combo on first load only.
        ''' </summary>
        Public Property UserRoleID As Integer?

        Sub New()

            ' Both flags start False, so a default instance reports that no spawn value was
            ' passed.
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False

        End Sub
    End Class
End Namespace
