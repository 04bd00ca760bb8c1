' Extends the framework cache item for ActionPriority with parameter lists for its stored
' procedure. Both lists are built fresh on each read and stay empty, so the procedure is always
' called without parameters.
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.ActionPriority


Public Class CacheItem
  Inherits Framework.CacheItem

  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

End Class


End Namespace
