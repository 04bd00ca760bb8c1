Namespace Client.Details
''' <summary>Carries data controlling the behaviour of Spawning the screen.</summary>
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ClientID As Integer? = Nothing

  ''' <summary>
  ''' The client to show; Nothing opens a blank screen for a new client.
  ''' </summary>
  Public Property ClientID As Integer?
    Get
      Return _ClientID
    End Get
    Set(value As Integer?)
      _ClientID = value
      If value IsNot Nothing Then HasSpawnCallValue = True
    End Set
  End Property
End Class
End Namespace
