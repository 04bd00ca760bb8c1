Namespace Silos.ErrorLog_SQLTimeoutList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public EVENTNAMECOUNT As String = "EVENTNAMECOUNT"
End Module
End Namespace
