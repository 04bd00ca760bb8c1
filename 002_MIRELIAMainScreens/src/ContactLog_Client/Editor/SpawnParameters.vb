Imports CloudStreet.WinForms.Interfaces

Namespace ContactLog_Client.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _ClientID As Integer? = Nothing
    Dim _ContactLogID As Integer? = Nothing

    ''' <summary>
    ''' The client a new log entry is added to.
    ''' </summary>
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set
            _ClientID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' The log entry to edit; Nothing adds a new one.
    ''' </summary>
    Public Property ContactLogID As Integer?
        Get
            Return _ContactLogID
        End Get
        Set
            _ContactLogID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
