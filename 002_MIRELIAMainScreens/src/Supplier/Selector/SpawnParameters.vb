Namespace Supplier.Selector
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region "FiltersValueCheck Support - Not Needed Universal Solution"

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Data Keys"

    'Identifiers for this Selector
    ' - used to properly select the primary key based on the DataKey
    '   defined in the grid.

    Private _SupplierID As Integer? = Nothing
    ''' <summary>
    ''' The supplier to preselect; setting it counts as a spawn value.
    ''' </summary>
    Public Property SupplierID As Integer?
        Get
            Return _SupplierID
        End Get
        Set(value As Integer?)
            _SupplierID = value
            If Not value Is Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
