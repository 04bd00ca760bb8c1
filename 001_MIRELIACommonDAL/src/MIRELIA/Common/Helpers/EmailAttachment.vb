Namespace Global.MIRELIA.Common.Helpers

    ''' <summary>
    ''' A file attached to an e-mail: its path (or name), and its content once read.
    ''' </summary>
    Public Class EmailAttachment
        Public Property FileName As String
        Public Property Content As Byte()
    End Class

End Namespace
