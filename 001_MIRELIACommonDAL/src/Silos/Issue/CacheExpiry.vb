Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Issue
Partial Public Class CacheExpiry


End Class
End Namespace
