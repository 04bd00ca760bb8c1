Imports CloudStreet.WinForms.Interfaces

Namespace RemoteServer.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Turns True when a non-Nothing RemoteServerID is assigned; the list's edit path does this,
    ''' and its add path leaves it False.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets it, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _RemoteServerID As Integer? = Nothing

    Public Property RemoteServerID As Integer?
        Get
            Return _RemoteServerID
        End Get
        Set
            _RemoteServerID = Value
            ' Setting Nothing never resets the flag.
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
