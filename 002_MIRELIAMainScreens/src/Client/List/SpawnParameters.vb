Namespace Client.List
''' <summary>Carries data controlling the behaviour of Spawning the screen.</summary>
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  ''' <summary>
  ''' Both flags default to False unless the caller sets them.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False
End Class
End Namespace
