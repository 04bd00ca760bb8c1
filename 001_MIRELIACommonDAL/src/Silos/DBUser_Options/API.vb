Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.DBUser_Options

    ''' <summary>
    ''' Holds the DBUser_Options cache list, which AppDBService and the cache expiry of other silos
    ''' clear.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    End Class

End Namespace
