' Carries the MachineID key of a single-machine query and turns it into its one stored-procedure
' parameter. Each read of either parameter property builds a new list.
Namespace Silos.Machine

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property MachineID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' A new list and a new parameter are built on every read, so a caller can change
                ' the list it gets without affecting other readers.
                Dim sqlParms As New List(Of SqlClient.SqlParameter)
                sqlParms.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
                Return sqlParms
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParms As New List(Of SqlClient.SqlParameter)
                sqlParms.AddRange(SQLParameters)
                Return sqlParms
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' VB still runs the parameterless base constructor first here, even though MyBase.New is
        ''' not written.
        ''' </summary>
        Public Sub New(MachineID As Integer?)
            Me.MachineID = MachineID
        End Sub

    End Class

End Namespace
