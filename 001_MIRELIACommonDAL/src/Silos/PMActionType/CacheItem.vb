' Extends the framework cache item for the PMActionType procedure, which takes no parameters, so
' both parameter lists come back empty.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.PMActionType

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)()

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the SQLParameters entries; here it is always empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
    End Sub

  End Class

End Namespace
