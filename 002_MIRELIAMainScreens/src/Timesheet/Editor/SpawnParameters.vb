' Carries the optional IDs handed to the timesheet editor through the ISpawnParameters interface.
' Each ID setter raises HasSpawnCallValue when it is given a value, so a caller can tell that at
' least one ID was supplied without testing each one.
Imports CloudStreet.WinForms.Interfaces
Namespace Timesheet.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Starts False and is only ever set True by the setters below. Assigning Nothing to an ID
    ''' afterwards does not reset it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean =False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No setter in this class changes this flag, so it stays False unless it is assigned directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean =False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Nothing means this ID was not supplied.
    ''' </summary>
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' For example, setting ClientID to 5 sets the flag True, and later setting ClientID to
            ' Nothing leaves it True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _EngineerUID As Integer? = Nothing
    Public Property EngineerUID As Integer?
        Get
            Return _EngineerUID
        End Get
        Set(value As Integer?)
            _EngineerUID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _JobID As Integer? = Nothing
    Public Property JobID As Integer?
        Get
            Return _JobID
        End Get
        Set(value As Integer?)
            _JobID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _MachineID As Integer? = Nothing
    Public Property MachineID As Integer?
        Get
            Return _MachineID
        End Get
        Set(value As Integer?)
            _MachineID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _TimesheetID As Integer? = Nothing
    Public Property TimesheetID As Integer?
        Get
            Return _TimesheetID
        End Get
        Set(value As Integer?)
            _TimesheetID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
