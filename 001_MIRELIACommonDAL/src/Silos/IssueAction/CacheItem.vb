' Holds one cached IssueAction entry, keyed by an optional action id, on top of the shared cache
' item. Its parameter properties turn that id into a stored procedure input. Each read builds a
' new list, so a caller can change the list it gets without affecting later reads.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos

    Namespace IssueAction

        Public Class CacheItem
            Inherits DAL.Framework.CacheItem

            Public Property ActionID As Int32?
            Public ReadOnly Property SQLParameters As List(Of SqlParameter)
                Get
                    Dim lst As New List(Of SqlParameter)
                    lst.Add(ParameterHelper.CreateParameter("ActionID", SqlDbType.Int, ParameterDirection.Input, Me.ActionID))
                    Return lst
                End Get
            End Property
            Public ReadOnly Property LinqParameters As List(Of SqlParameter)
                Get
                    Dim lst As New List(Of SqlParameter)
                    ' Holds the same parameters as SQLParameters, but in a separate list.
                    lst.AddRange(SQLParameters)
                    Return lst
                End Get
            End Property

            Public Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByVal ActionID As Int32?)
                Me.ActionID = ActionID
            End Sub

        End Class

    End Namespace

End Namespace
