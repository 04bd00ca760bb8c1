' Carries the values passed into the part selector when it is opened: three filters and a part
' key. Each setter stores its value and raises HasSpawnCallValue when the value is meaningful, and
' none of them ever lowers it, so one meaningful assignment leaves it True.
Namespace Part.Selector
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region "FiltersValueCheck Support - Not Needed Universal Solution"

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' No setter here ever changes this flag, so it stays False unless set from outside.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Filters"

    Private _Main_IsActive As Boolean? = False
    ''' <summary>
    ''' Only True raises the flag; assigning False or Nothing stores the value but leaves the flag
    ''' as it was.
    ''' </summary>
    Public Property Main_IsActive As Boolean?
        Get
            Return _Main_IsActive
        End Get
        Set(value As Boolean?)
            _Main_IsActive = value
            If value.GetValueOrDefault Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_MachineModelID As Integer? = Nothing
    ''' <summary>
    ''' Any non-Nothing value raises the flag, including 0.
    ''' </summary>
    Public Property Main_MachineModelID As Integer?
        Get
            Return _Main_MachineModelID
        End Get
        Set(value As Integer?)
            _Main_MachineModelID = value
            If Not value Is Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_OrderTypeID As Integer? = Nothing
    Public Property Main_OrderTypeID As Integer?
        Get
            Return _Main_OrderTypeID
        End Get
        Set(value As Integer?)
            _Main_OrderTypeID = value
            If Not value Is Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region

#Region "Data Keys"

    'Identifiers for this Selector
    ' - used to properly select the primary key based on the DataKey
    '   defined in the grid.

    Private _PartID As Integer? = Nothing
    ''' <summary>
    ''' Key used to preselect a row by the grid's PartID data key; like the filters, any non-Nothing
    ''' value raises HasSpawnCallValue.
    ''' </summary>
    Public Property PartID As Integer?
        Get
            Return _PartID
        End Get
        Set(value As Integer?)
            _PartID = value
            If Not value Is Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
