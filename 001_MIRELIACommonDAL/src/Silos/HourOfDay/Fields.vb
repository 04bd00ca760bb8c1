' Holds the string "HOUROFDAY" in a public, writable module-level field.
Imports System.Linq.Expressions

Namespace Silos.HourOfDay

    Public Module Fields
        Public HOUROFDAY As String = "HOUROFDAY"
    End Module

End Namespace
