Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.RefreshIndexes
''' <summary>
''' Rebuilding indexes changes no data, so nothing is cleared.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

End Class
End Namespace
