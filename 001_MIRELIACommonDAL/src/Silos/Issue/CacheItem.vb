Namespace Silos.Issue
Partial Public Class CacheItem
    Inherits MIRELIA.Common.DAL.Framework.CacheItem

End Class
End Namespace
