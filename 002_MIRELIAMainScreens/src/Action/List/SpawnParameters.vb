' Configuration.Initialise converts its argument to this class with CType, so passing a different
' ISpawnParameters type throws there. Both flags start as False.
Namespace Action.List
''' <summary>Carries data controlling the behaviour of Spawning the screen.</summary>
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
