Imports CloudStreet.WinForms.Interfaces

Namespace ContactLog_Supplier.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _SupplierID As Integer? = Nothing
    Dim _ContactLogID As Integer? = Nothing

    ''' <summary>
    ''' The supplier a new entry is logged against.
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

    ''' <summary>
    ''' The entry to edit; Nothing adds a new one.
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
