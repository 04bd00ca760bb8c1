' Holds the single issue key used to cache and fetch one issue, and turns it into the SQL
' parameter list for the stored procedure call.
Imports System.Data.SqlClient

Namespace Silos.Issue
    Partial Public Class CacheItem : Inherits DAL.Framework.CacheItem

        Public Property IssueID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                params.Add(Helpers.ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))

                Return params
            End Get
        End Property
        ''' <summary>
        ''' A new list holding the same parameter objects as SQLParameters; this key adds no further
        ''' client-side filters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property
        Public Sub New()
        End Sub
        Public Sub New(
ByVal IssueID As Integer?)

            Me.IssueID = IssueID

        End Sub

    End Class
End Namespace
