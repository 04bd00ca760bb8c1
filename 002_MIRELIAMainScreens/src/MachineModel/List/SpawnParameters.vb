' Carries two ISpawnParameters flags for a spawn call, both False until a caller sets them.
Imports CloudStreet.WinForms.Interfaces

Namespace MachineModel.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
