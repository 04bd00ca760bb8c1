' Public string fields ACTIONPRIORITYID and ACTIONPRIORITYNAME, each holding its own name.
Imports MIRELIA.Common.DAL.Framework.DataItem

Namespace Silos.ActionPriority


Public Module Fields
    Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"


End Module

End Namespace
