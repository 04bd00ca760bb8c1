Namespace Silos.ErrorLog_SQLTimeoutAlertText
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public FROMDATETIME As String = "FROMDATETIME"
    Public ISALERT As String = "ISALERT"
    Public ISAUTOSQLTIMEOUTAZURELEVEL As String = "ISAUTOSQLTIMEOUTAZURELEVEL"
    Public TIMEOUTALERTTEXT As String = "TIMEOUTALERTTEXT"
    Public TODATETIME As String = "TODATETIME"
End Module
End Namespace
