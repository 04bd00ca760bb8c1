Namespace Job.Editor

	''' <summary>
	''' The  business status of the screen represented as a structure only where both members cannot be True at once. 
	''' When a single value is required - as a business contextual value, use the Member.
	''' When a combination of values is required - as an eventargs or method parameter containing
	''' multiple values, use the Structure. It's important that only one ( Enum / Structure ) is 
	''' used and not both of them.
	''' </summary>
	''' <remarks></remarks>
	Public Structure State

		Private _Add As Boolean

		Private _Edit As Boolean

		Public ReadOnly Property Add As Boolean
			Get
				Return _Add
			End Get
		End Property

		Public ReadOnly Property Edit As Boolean
			Get
				Return _Edit
			End Get
		End Property

		''' <summary>
		''' Both flags are set only here, so a State never changes after construction. A default
		''' State has Add and Edit both False.
		''' </summary>
		Public Sub New(Add As Boolean, Edit As Boolean)
			_Add = Add
			_Edit = Edit
		End Sub

	End Structure

End Namespace
