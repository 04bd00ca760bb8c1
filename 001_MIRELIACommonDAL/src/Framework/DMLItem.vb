Namespace Framework

    ''' <summary>
    ''' The DML payload a ProcResult may carry; no call fills it yet.
    ''' </summary>
    Public Class DMLItem
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
