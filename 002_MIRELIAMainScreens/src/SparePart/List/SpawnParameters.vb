' Holds the optional client, machine, machine range and date values passed when the spare part
' list is spawned. Each nullable setter stores its value and, when that value is not Nothing,
' raises both HasSpawnCallValue and HasVisibleFilterSpawnCallValue. Setting Nothing leaves the
' flags as they were, so once any property has held a value, both flags stay true.
Namespace SparePart.List
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' False until a setter receives a non-null value; only the property setters below change it,
    ''' and none of them resets it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Nothing means no client value was passed in the spawn call.
    ''' </summary>
    Private _ClientID As Nullable(Of Integer) = Nothing
    Public Property ClientID() As Nullable(Of Integer)
        Get
            Return _ClientID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _ClientID = value
            ' Example: ClientID = 5 sets both flags; a later ClientID = Nothing clears the stored
            ' value but both flags remain true.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _FromDate As Nullable(Of DateTime) = Nothing
    Public Property FromDate() As Nullable(Of DateTime)
        Get
            Return _FromDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' FromDate and ToDate are set independently; nothing here compares the two dates.
            _FromDate = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _MachineID As Nullable(Of Integer) = Nothing
    Public Property MachineID() As Nullable(Of Integer)
        Get
            Return _MachineID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _MachineID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _MachineRangeID As Nullable(Of Integer) = Nothing
    Public Property MachineRangeID() As Nullable(Of Integer)
        Get
            Return _MachineRangeID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _MachineRangeID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _ToDate As Nullable(Of DateTime) = Nothing
    Public Property ToDate() As Nullable(Of DateTime)
        Get
            Return _ToDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ToDate = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
