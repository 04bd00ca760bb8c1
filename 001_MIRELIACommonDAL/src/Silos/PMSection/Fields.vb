Namespace Silos.PMSection
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public PMSECTIONID As String = "PMSECTIONID"
    Public PMSECTIONNAME As String = "PMSECTIONNAME"
End Module
End Namespace
