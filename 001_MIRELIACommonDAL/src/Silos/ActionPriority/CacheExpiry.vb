' Declares an empty CacheExpiry class for ActionPriority that holds no expiry routines.
Imports MIRELIA.Common.DAL.Framework.CacheItem

Namespace Silos.ActionPriority


Public Class CacheExpiry
End Class

End Namespace
