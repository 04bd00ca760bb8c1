' Extends Framework.CacheItem with the PartID key, which Get uses to match cached Part results and
' to build the procedure's single parameter.
Namespace Silos.Part

    Public Class CacheItem : Inherits Framework.CacheItem

        Public Property PartID As Integer?

        ''' <summary>
        ''' Builds a new list with a new SqlParameter on every read, so each caller gets objects
        ''' that belong to no other command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of SqlClient.SqlParameter)

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PartID", SqlDbType.Int, ParameterDirection.Input, PartID))

                Return (parameters)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of SqlClient.SqlParameter)(SQLParameters)

                Return (parameters)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal PartID As Integer?)
            Me.PartID = PartID
        End Sub
    End Class


End Namespace
