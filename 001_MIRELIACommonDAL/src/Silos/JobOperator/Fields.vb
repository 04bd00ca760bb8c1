' Module-level public strings whose values repeat their own upper-case names.
Namespace Silos.JobOperator

Public Module Fields
Public JOBID As String = "JOBID"
Public OPERATORID As String = "OPERATORID"
Public OPERATORNAME As String = "OPERATORNAME"

End Module

End Namespace
