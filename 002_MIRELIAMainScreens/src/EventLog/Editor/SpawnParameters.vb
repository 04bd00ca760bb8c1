Imports CloudStreet.WinForms.Interfaces

Namespace EventLog.Editor
''' <summary>
''' Carries the event log ID that the list screen passes when it opens the editor dialog; assigning
''' any non-Nothing ID also raises HasSpawnCallValue.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _EventLogID As Integer? = Nothing

    Public Property EventLogID As Integer?
        Get
            Return _EventLogID
        End Get
        Set
            _EventLogID = Value
            ' Setting Nothing never resets the flag.
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
