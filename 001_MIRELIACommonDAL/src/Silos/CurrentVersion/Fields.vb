Namespace Silos.CurrentVersion
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public CURRENTVERSIONID As String = "CURRENTVERSIONID"
    Public VERSIONDATETIME As String = "VERSIONDATETIME"
    Public VERSIONNUMBER As String = "VERSIONNUMBER"
End Module
End Namespace
