' Declares an empty class in the Client_SimpleList namespace.
Namespace Silos.Client_SimpleList

 Public Class CacheExpiry

 End Class

End Namespace
