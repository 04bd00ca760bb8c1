' Carries optional client and machine IDs for opening the job list. Through ISpawnParameters it
' reports whether either ID was supplied.
Imports MIRELIA.Common.BO
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Screens.Base
Imports MIRELIA.Common.DAL.Framework
Imports CloudStreet.WinForms.Controls.Base
Imports MIRELIA.Common.Helpers

Namespace Job.List
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientID As Integer? = Nothing
	Public Property ClientID As Integer?
		Get
			Return _ClientID
		End Get
		Set(value As Integer?)
			' The two flags are only ever raised, never lowered. For example, setting ClientID to
			' 5 and then to Nothing still leaves both flags True.
			_ClientID = value
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
			If value.HasValue Then
				HasVisibleFilterSpawnCallValue = True
			End If
		End Set
	End Property

	Private _MachineID As Integer? = Nothing
	Public Property MachineID As Integer?
		Get
			Return _MachineID
		End Get
		Set(value As Integer?)
			' Works the same way as ClientID, so setting either ID alone raises both flags.
			_MachineID = value
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
			If value.HasValue Then
				HasVisibleFilterSpawnCallValue = True
			End If
		End Set
	End Property
End Class
End Namespace
