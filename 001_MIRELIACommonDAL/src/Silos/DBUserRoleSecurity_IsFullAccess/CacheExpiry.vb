' Declares a CacheExpiry class that has no members.
Namespace Silos.DBUserRoleSecurity_IsFullAccess

  Public Class CacheExpiry

  End Class

End Namespace
