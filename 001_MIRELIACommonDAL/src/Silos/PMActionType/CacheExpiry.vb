' Declares the PMActionType CacheExpiry class, which has no members.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.PMActionType

  Public Class CacheExpiry

  End Class
End Namespace
