Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.ContactLog_ActionCount

    ''' <summary>
    ''' Holds the ContactLog_ActionCount cache list, which AppDBService and the cache expiry of
    ''' other silos clear.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    End Class

    ''' <summary>
    ''' The entry type of CacheItemList, which Supplier's CacheExpiry clears by type.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem
    End Class

End Namespace
