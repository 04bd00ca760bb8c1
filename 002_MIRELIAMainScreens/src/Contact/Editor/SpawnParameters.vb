Imports CloudStreet.WinForms.Interfaces

Namespace Contact.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _ClientID As Integer? = Nothing
    Dim _ContactID As Integer? = Nothing
    Dim _SupplierID As Integer? = Nothing

    ''' <summary>
    ''' The client a new contact is added to.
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
    ''' The contact to edit; Nothing adds a new one.
    ''' </summary>
    Public Property ContactID As Integer?
        Get
            Return _ContactID
        End Get
        Set
            _ContactID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' The supplier a new contact is added to.
    ''' </summary>
    Public Property SupplierID As Integer?
        Get
            Return _SupplierID
        End Get
        Set
            _SupplierID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
