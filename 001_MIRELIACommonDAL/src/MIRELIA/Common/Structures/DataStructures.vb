' Declares the read-only contract for a custom method's result: message text, a separate user
' message, and flags for success, errors and specific kinds of data error. It has no setters, so
' each value comes from the implementing class.
Imports MIRELIA.Common.DAL
Namespace Global.MIRELIA.Common.Structures

''' <summary>Interface for Custom Method Results.</summary>
Public Interface ICustomMethodResult
	ReadOnly Property Message As String
	ReadOnly Property UserMessage As String
	ReadOnly Property Success As Boolean
	ReadOnly Property HasError As Boolean
	ReadOnly Property HasMessage As Boolean
	ReadOnly Property IsSingleRowDataError As Boolean
	ReadOnly Property IsEmptyDataError As Boolean
	ReadOnly Property IsScreenDataException As Boolean
End Interface

End Namespace
