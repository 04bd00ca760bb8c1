' Carries the two ISpawnParameters flags for the title list screen; both start False, and only
' callers can set them.
#Region "Imports"

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

#End Region

Namespace Title.List

	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Sub New()
		End Sub

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
