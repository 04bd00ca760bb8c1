' Column names in the MachineModel result set; ApplyLinq reads rows through ISACTIVE,
' MACHINEMODELID and MACHINERANGEID.
Namespace Silos.MachineModel
  Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public MACHINEMODELID As String = "MACHINEMODELID"
    Public MACHINEMODELNUMBER As String = "MACHINEMODELNUMBER"
    Public MACHINERANGEID As String = "MACHINERANGEID"
    Public MACHINERANGENAME As String = "MACHINERANGENAME"
  End Module
End Namespace
