Imports CloudStreet.WinForms.Interfaces

Namespace Address.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag; it keeps its False default unless set from outside.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _AddressID As Integer? = Nothing

    ''' <summary>
    ''' The address to edit; Nothing adds a new one.
    ''' </summary>
    Public Property AddressID As Integer?
        Get
            Return _AddressID
        End Get
        Set
            _AddressID = Value
            ' Only a non-Nothing value sets the flag, and nothing here resets it, so assigning
            ' Nothing after an ID leaves HasSpawnCallValue True.
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
