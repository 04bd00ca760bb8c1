' Carries the part and order type identifiers given when the editor is spawned. HasSpawnCallValue
' records that at least one non-null value was supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace Part.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Dim _OrderTypeID As Integer? = Nothing
    Dim _PartID As Integer? = Nothing

    Public Property OrderTypeID As Integer?
        Get
            Return _OrderTypeID
        End Get
        Set
            _OrderTypeID = Value
            ' The flag is only raised, never lowered. Setting PartID to 5 and then back to Nothing
            ' still leaves HasSpawnCallValue True.
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Public Property PartID As Integer?
        Get
            Return _PartID
        End Get
        Set
            _PartID = Value
            If Value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
