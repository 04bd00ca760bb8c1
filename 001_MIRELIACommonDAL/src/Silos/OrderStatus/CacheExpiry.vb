' Declares an order status cache expiry class with no members.
Namespace Silos.OrderStatus
Public Class CacheExpiry

End Class
End Namespace
