' Cache entry for the local date-time query; it adds no filter values, so SQLParameters and
' LinqParameters both return new empty lists and the procedure runs without arguments.
Namespace Silos.LocalDateTime
    Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        Return result
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub

  End Class

End Namespace
