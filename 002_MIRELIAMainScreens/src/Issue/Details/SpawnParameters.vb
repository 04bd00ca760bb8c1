' Carries the arguments for opening the issue details screen through the WinForms spawn-parameter
' interface, where the flags report whether a spawn value was supplied.
Imports MIRELIA.Common.Interfaces
Namespace Issue.Details

  Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _IssueID As Integer? = Nothing
    Public Property IssueID As Integer?
      Get
        Return _IssueID
      End Get
      Set(value As Integer?)
        _IssueID = value
        ' The flag is only raised here: setting IssueID back to Nothing leaves HasSpawnCallValue
        ' True.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
