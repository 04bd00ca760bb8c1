' Carries optional start-up filter values for the ancillary list screen through ISpawnParameters.
' Setting any of the five nullable filter properties to a value raises both flags together, which
' tells the caller that a spawn value was given and that the filter panel should show it. Setting
' a property to Nothing leaves the flags unchanged, so once a flag is raised it stays True unless
' it is written back directly.
Imports CloudStreet.WinForms.Interfaces

Namespace AncillaryEquipment.List

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
      Get
        Return _HasSpawnCallValue
      End Get
      Set(value As Boolean)
        _HasSpawnCallValue = value
      End Set
    End Property
    Private _HasSpawnCallValue As Boolean = False

    ''' <summary>
    ''' The setters raise this flag alongside HasSpawnCallValue, but each flag can be assigned on
    ''' its own, so the two can differ.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
      Get
        Return _HasVisibleFilterSpawnCallValue
      End Get
      Set(value As Boolean)
        _HasVisibleFilterSpawnCallValue = value
      End Set
    End Property
    Private _HasVisibleFilterSpawnCallValue As Boolean = False


    Public Property ClientID As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        _ClientID = value
        ' Example: ClientID = 5 sets both flags True. A later ClientID = Nothing clears _ClientID,
        ' but both flags stay True.
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _ClientID As Integer? = Nothing

    ''' <summary>
    ''' FromDate and ToDate are stored exactly as given. Neither setter compares one date against
    ''' the other.
    ''' </summary>
    Public Property FromDate As Date?
      Get
        Return _FromDate
      End Get
      Set(value As Date?)
        _FromDate = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _FromDate As Date? = Nothing

    Public Property MachineID As Integer?
      Get
        Return _MachineID
      End Get
      Set(value As Integer?)
        _MachineID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _MachineID As Integer? = Nothing

    Public Property MachineRangeID As Integer?
      Get
        Return _MachineRangeID
      End Get
      Set(value As Integer?)
        _MachineRangeID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _MachineRangeID As Integer? = Nothing

    Public Property ToDate As Date?
      Get
        Return _ToDate
      End Get
      Set(value As Date?)
        _ToDate = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _ToDate As Date? = Nothing
  End Class

End Namespace
