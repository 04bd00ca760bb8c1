Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Framework

    Partial Public Class Proc
        Implements IDisposable, ICloneable

#Region "Constructors"

        Public Sub New()
            Audit = New Audit()

            'Initialize [CacheItem]
            CacheItem = New CacheItem()
        End Sub

        ''' <summary>
        ''' Me.New() must run first so Audit and CacheItem exist before the timeout is set.
        ''' </summary>
        Sub New(ByVal timeout As Integer)
            Me.New()
            QueryTimeout = timeout
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' MemberwiseClone is shallow. The clone
        ''' shares Audit with the original but gets its own Parameters list and a new CacheItem,
        ''' so disposing one does not affect the other.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim o As Proc = CType(Me.MemberwiseClone(), Proc)

            o.Audit = Audit
            o.CacheItem = New CacheItem()
            If Parameters IsNot Nothing Then o.Parameters = New List(Of SqlClient.SqlParameter)(Parameters)

            Return o
        End Function

#End Region

#Region "Variables & Properties"

        Public ProcName As String

        Property Parameters As List(Of SqlClient.SqlParameter)
        Property CacheItem As CacheItem
        Property CacheItemID As Long

        Property QueryTimeout As Integer
        Property CacheExpiryMins As Integer?

        Property Audit As Audit

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean

        ''' <summary>
        ''' The Parameters list is only emptied, while CacheItem is disposed, so a Proc must not be
        ''' disposed while its CacheItem is still in use.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed resources
                    Parameters?.Clear()

                    If CacheItem IsNot Nothing Then CacheItem.Dispose()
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
