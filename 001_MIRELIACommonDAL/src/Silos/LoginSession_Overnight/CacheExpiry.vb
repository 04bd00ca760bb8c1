' Empties the login-session and unauthorised-session caches after the overnight session procedure
' runs.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.LoginSession_Overnight
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            Common.Helpers.APSV.DataLayer.LoginSession.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
        End Sub

    End Class
End Namespace
