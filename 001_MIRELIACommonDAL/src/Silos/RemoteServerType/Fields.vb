Namespace Silos.RemoteServerType
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public REMOTESERVERTYPEID As String = "REMOTESERVERTYPEID"
    Public REMOTESERVERTYPENAME As String = "REMOTESERVERTYPENAME"
End Module
End Namespace
