' Declares an empty class with no members for job type.
Namespace Silos.JobType
Public Class CacheExpiry

End Class
End Namespace
