' Cache item for the simple client list. Its stored procedure takes no parameters, so
' SQLParameters and LinqParameters both return a new empty list on each read.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Client_SimpleList

 Public Class CacheItem
  Inherits Framework.CacheItem

#Region "Parameters"

  ' SQL Parameters
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
   Get
    Dim parameters As New List(Of SqlParameter)
    Return parameters
   End Get
  End Property

  ' Linq Parameters
  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
   Get
    Dim parameters As New List(Of SqlParameter)
    parameters.AddRange(SQLParameters)
    Return parameters
   End Get
  End Property

#End Region

#Region "Methods"

  Public Sub New()

  End Sub

#End Region

 End Class
End Namespace
