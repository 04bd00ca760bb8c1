Namespace Silos.ErrorType
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public ERRORTYPEID As String = "ERRORTYPEID"
    Public ERRORTYPENAME As String = "ERRORTYPENAME"
End Module
End Namespace
