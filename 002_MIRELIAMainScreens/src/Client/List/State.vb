' Immutable flag telling whether the client list grid has no data.
Namespace Client.List
	Public Structure [State]
		Public ReadOnly Property [HasNoGridData] As Boolean

		Public Sub New(ByVal [HasNoGridData] As Boolean)
			Me.HasNoGridData = [HasNoGridData]
		End Sub
	End Structure
End Namespace
