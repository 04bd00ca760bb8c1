' Names the MasterData columns as public module strings; ApplyLinq reads CLIENTID, MACHINEID and
' MACHINERANGEID to filter rows.
Namespace Silos.Machine_SimpleList
	Public Module Fields
		Public CLIENTID As String = "CLIENTID"
		Public ISCONFIRMEDORDER As String = "ISCONFIRMEDORDER"
		Public MACHINEFULLNAME As String = "MACHINEFULLNAME"
		Public MACHINEID As String = "MACHINEID"
		Public MACHINEMODELID As String = "MACHINEMODELID"
		Public MACHINERANGEID As String = "MACHINERANGEID"
	End Module
End Namespace
