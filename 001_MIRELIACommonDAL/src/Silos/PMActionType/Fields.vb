' Column names of the PMActionType result rows, used as DataRow field keys.
Namespace Silos.PMActionType

  Public Module Fields

    Public PMACTIONTYPEID As String = "PMACTIONTYPEID"
    Public PMACTIONTYPENAME As String = "PMACTIONTYPENAME"

  End Module

End Namespace
