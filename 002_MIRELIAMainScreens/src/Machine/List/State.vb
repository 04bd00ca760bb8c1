' Immutable holder for one flag: whether the grid has no data.
Namespace Machine.List

Public Structure State
   Public ReadOnly Property HasNoGridData As Boolean

   Public Sub New(ByVal HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
   End Sub
End Structure

End Namespace
