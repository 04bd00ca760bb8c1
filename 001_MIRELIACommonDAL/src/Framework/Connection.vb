Imports System.Data.SqlClient

Namespace Framework

    Partial Public Class Connection
        Implements IDisposable

#Region "Variables & Properties"

        ''' <summary>
        ''' Conn is Nothing until a connection is opened, and Dispose allows for that. Once opened
        ''' by OpenConn, a connection that a command has closed is opened again when next read;
        ''' only CloseConn ends that.
        ''' </summary>
        Property Conn As SqlConnection
            Get
                If _isOpen AndAlso _conn IsNot Nothing AndAlso _conn.State = ConnectionState.Closed Then
                    _conn.Open()
                End If
                Return _conn
            End Get
            Set(value As SqlConnection)
                _conn = value
            End Set
        End Property
        Private _conn As SqlConnection
        Private _isOpen As Boolean

        Public ConnectionError As String

        ''' <summary>
        ''' The credentials the silo APIs of an AppDBService are created with. OpenConn sets them
        ''' when none were given.
        ''' </summary>
        Public Property AppDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Methods "

        ''' <summary>
        ''' Opens Conn on the database with SQL Server authentication. On failure it returns False
        ''' and ConnectionError tells why.
        ''' </summary>
        Public Function OpenConn(server As String, database As String, user As String, password As String) As Boolean
            ConnectionError = Nothing
            Try
                CloseConn()
                _conn = New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = server, .InitialCatalog = database, .UserID = user, .Password = password}.ConnectionString)
                _conn.Open()
                _isOpen = True
                If AppDbCredentials Is Nothing Then
                    AppDbCredentials = New Framework.AppDBCredentials With {.Server = server, .Database = database, .UserName = user, .Password = password}
                End If
                Return True
            Catch ex As Exception
                ConnectionError = ex.Message
                Return False
            End Try
        End Function

        Public Sub CloseConn()
            _isOpen = False
            _conn?.Close()
        End Sub

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean

        ''' <summary>
        ''' Closing is skipped when Conn is Nothing or already Closed, and disposedValue makes any
        ''' later Dispose call do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed resources
                    If Not (Me.Conn Is Nothing) AndAlso Me.Conn.State <> ConnectionState.Closed Then
                        Me.CloseConn()
                    End If
                End If
            End If

            ' dispose unmanaged resources

            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "

        ' DO NOT CHANGE THIS CODE.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

    End Class

End Namespace
