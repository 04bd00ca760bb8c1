' Carries optional client and machine IDs passed to the issue list screen when it is opened. Each
' has a pair of flags that report whether any value was supplied.
Imports CloudStreet.WinForms.Interfaces
Namespace Issue.List
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
  Public Property ClientID As Integer?
    Get
      Return _ClientID
    End Get
    Set(value As Integer?)
      _ClientID = value
      ' The flags are only ever set to True. Assigning Nothing later leaves them True, so once a
      ' value has been given they stay set.
      If (value.HasValue) Then HasSpawnCallValue = True
      If (value.HasValue) Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property
  Private _ClientID As Integer? = Nothing

  Public Property MachineID As Integer?
    Get
      Return _MachineID
    End Get
    Set(value As Integer?)
      _MachineID = value
      If (value.HasValue) Then HasSpawnCallValue = True
      If (value.HasValue) Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property
  Private _MachineID As Integer? = Nothing

End Class
End Namespace
