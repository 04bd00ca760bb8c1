' Declares an empty class, with no members, in the IssueAction_List namespace.
Namespace Silos

	Namespace IssueAction_List
		Public Class CacheExpiry

		End Class
	End Namespace

End Namespace
