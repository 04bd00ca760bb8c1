' Declares a class with no members, so it expires no caches.
Namespace Silos.RemoteServerType
Public Class CacheExpiry

End Class
End Namespace
