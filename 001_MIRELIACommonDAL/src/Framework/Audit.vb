' Holds the details of one procedure call for auditing: its name, the number, procedure, line,
' message, severity and state of an SQL error, and queues of error messages.
Imports MIRELIA.Common.DAL.Framework

Namespace Framework

    Partial Public Class Audit

#Region "Variables & Properties"

        Public ProcName As String

        Public ExceptionNumber As Integer
        Public ExceptionProcedure As String
        Public ExceptionLineNo As Integer
        Public ExceptionMessage As String
        Public ExceptionSeverity As Integer
        Public ExceptionState As Integer

        Public ErrorMessages As List(Of Concurrent.ConcurrentQueue(Of ErrorMessage))

#End Region

    End Class

End Namespace
