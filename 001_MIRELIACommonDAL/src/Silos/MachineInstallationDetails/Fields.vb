' Column-name strings for machine installation detail rows. Each value equals its upper-case field
' name, and the fields are public variables, not constants.
Namespace Silos.MachineInstallationDetails
	Public Module Fields
		Public MACHINEID As String = "MACHINEID"
		Public MACHINEINSTALLATIONID As String = "MACHINEINSTALLATIONID"
		Public MACHINEINSTALLATIONKEYID As String = "MACHINEINSTALLATIONKEYID"
		Public MACHINEINSTALLATIONKEYNAME As String = "MACHINEINSTALLATIONKEYNAME"
		Public MACHINEINSTALLATIONTYPEID As String = "MACHINEINSTALLATIONTYPEID"
		Public MACHINEINSTALLATIONVALUE As String = "MACHINEINSTALLATIONVALUE"
	End Module
End Namespace
