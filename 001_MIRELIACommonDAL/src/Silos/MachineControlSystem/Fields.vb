' Holds the column-name strings used to read the IsActive and machine control system ID fields
' from cached rows during filtering.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants.Enums

Namespace Silos.MachineControlSystem
#Region "Fields"

#Region "MachineControlSystem"

Public Module Fields
  Public ISACTIVE As String = "ISACTIVE"
  Public MACHINECONTROLSYSTEMID As String = "MACHINECONTROLSYSTEMID"
  Public MACHINECONTROLSYSTEMNAME As String = "MACHINECONTROLSYSTEMNAME"
End Module

#End Region

#End Region
End Namespace
