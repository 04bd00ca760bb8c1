' Declares an empty CacheExpiry class with no fields or methods.
Namespace Silos.Machine_SimpleList
	Public Class CacheExpiry
	End Class
End Namespace
