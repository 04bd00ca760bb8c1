' Carries the supplier to open in the Details screen. The parameterless constructor leaves every
' value unset. Assigning a non-Nothing SupplierID also sets HasSpawnCallValue to True, and setting
' it back to Nothing leaves that flag as it was.
Namespace Supplier.Details
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
        Me._SupplierID = Nothing
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SupplierID As Integer?
    Public Property SupplierID As Integer?
        Get
            Return _SupplierID
        End Get
        Set
            Me._SupplierID = Value
            If Value Is Nothing Then Exit Property
            Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
