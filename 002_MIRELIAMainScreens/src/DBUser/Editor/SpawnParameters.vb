Imports CloudStreet.WinForms.Interfaces
Namespace DBUser.Editor
Public Class SpawnParameters
    Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    ''' <summary>
    ''' Backing field of DBUserID, read and written only through that property.
    ''' </summary>
    Dim _DBUserID As Integer? = Nothing
    ''' <summary>
    ''' The user to edit; Nothing adds a new user.
    ''' </summary>
    Public Property DBUserID As Integer?
        Get
            Return _DBUserID
        End Get
        Set
            _DBUserID = Value
            ' Assigning a user ID raises HasSpawnCallValue, but assigning Nothing later leaves the
            ' flag as it was, so it records that an ID was once set.
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
