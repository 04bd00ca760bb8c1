Imports CloudStreet.WinForms.Interfaces
Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Carries the ID of the record the editor opens on, and the list screen fills it from the grid
''' row. Setting it to any non-Nothing value also sets HasSpawnCallValue, and setting Nothing
''' afterwards does not clear that flag.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Dim _UserRoleSecurityID As Integer? = Nothing
    ''' <summary>
    ''' The role permission (role and security group) to edit.
    ''' </summary>
    Public Property UserRoleSecurityID As Integer?
        Get
            Return _UserRoleSecurityID
        End Get
        Set
            _UserRoleSecurityID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
