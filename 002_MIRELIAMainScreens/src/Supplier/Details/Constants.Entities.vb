' Holds a read-only add/edit flag pair, set through the constructor.
Namespace Supplier.Details

  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Sub New(Add As Boolean, Edit As Boolean)
      Me._Add = Add
      Me._Edit = Edit
    End Sub
  End Structure

End Namespace
