' Declares a shared text prefix for the opening words of error messages.
Option Strict On
Option Explicit On

Imports MIRELIA.Common.DAL
Namespace Global.MIRELIA.Common

    Public Module Constants


        Public Const AN_ERROR_OCCURRED_WHILE As String = "An error occurred while"

    End Module

End Namespace
