Namespace Framework

    ''' <summary>
    ''' An error record, queued from several threads (Audit.ErrorMessages,
    ''' DataLayer.ErrorMessageList).
    ''' </summary>
    Public Class ErrorMessage
    End Class

End Namespace
