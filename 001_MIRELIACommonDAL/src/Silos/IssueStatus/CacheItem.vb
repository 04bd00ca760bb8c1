' Gives the IssueStatus cache item its procedure parameters, always an empty list. LinqParameters
' returns a fresh list copied from them, and CacheExpiry has no members.
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.IssueStatus
Public Class CacheExpiry

End Class
Public Class CacheItem
    Inherits MIRELIA.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Return Parameters
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Parameters.AddRange(SQLParameters)
            Return Parameters
        End Get
    End Property

End Class

End Namespace
