Imports CloudStreet.WinForms.Interfaces

Namespace Config.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' The database holds one config row (ID 1), so the options open on it unless a caller names
    ''' another.
    ''' </summary>
    Dim _ConfigID As Integer? = 1

    Public Property ConfigID As Integer?
        Get
            Return _ConfigID
        End Get
        Set
            _ConfigID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
