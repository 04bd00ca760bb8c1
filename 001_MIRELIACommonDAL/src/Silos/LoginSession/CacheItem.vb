' Cache entry for the login session query, keyed by an optional DBUserID. That value becomes the
' procedure's only input parameter, built anew on each read of SQLParameters. API.Get compares it
' to pick a cached entry, and the parameterless constructor leaves it Nothing.
Namespace Silos.LoginSession
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property DBUserID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter) From
        {
          Helpers.ParameterHelper.CreateParameter(NameOf(DBUserID), SqlDbType.Int, ParameterDirection.Input, Me.DBUserID)
        } '_END result...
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

    Public Sub New(ByVal DBUserID As Integer?)
      MyBase.New
      Me.DBUserID = DBUserID
    End Sub

  End Class

End Namespace
