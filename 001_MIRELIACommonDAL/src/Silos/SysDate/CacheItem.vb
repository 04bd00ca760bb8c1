' Defines the SysDate cache entry, whose parameter lists are always empty, so the stored procedure
' is called with no parameters.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.SysDate
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim retParams As New List(Of SqlParameter)
            Return retParams
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim retParams As New List(Of SqlParameter)
            ' Copies SQLParameters, so this list is empty as well.
            retParams.AddRange(SQLParameters)
            Return retParams
        End Get
    End Property

    Sub New()
    End Sub

End Class
End Namespace
