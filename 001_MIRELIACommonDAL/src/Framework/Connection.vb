Imports System.Data.SqlClient

Namespace Framework

    Partial Public Class Connection
        Implements IDisposable

#Region "Variables & Properties"

        ''' <summary>
        ''' Conn is Nothing until a connection is opened, and Dispose allows for that.
        ''' </summary>
        Property Conn As SqlConnection

        Public ConnectionError As String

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
