' Declares this silo's CacheExpiry class with no members.
Namespace Silos.JobPMService_Details

Public Class CacheExpiry
End Class

End Namespace
