' Declares an empty class in the HourOfDay namespace, with no members.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers


Namespace Silos.HourOfDay

Public Class CacheExpiry

End Class

End Namespace
