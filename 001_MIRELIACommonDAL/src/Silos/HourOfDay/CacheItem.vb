' Specialises the framework cache item for a load that takes no arguments. SQLParameters builds a
' new empty list on each read, and LinqParameters copies that into another new list, so a caller
' that adds to one list never changes later reads.
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers

Namespace Silos.HourOfDay

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim SQLParams As List(Of SqlParameter) = New List(Of SqlParameter)
            Return SQLParams
        End Get
    End Property

    Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim LinqParams As List(Of SqlParameter) = New List(Of SqlParameter)
            LinqParams.AddRange(SQLParameters)
            Return LinqParams
        End Get
    End Property

End Class
End Namespace
