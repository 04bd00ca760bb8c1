' Column names used to read job PM service detail rows by name; CacheItem filters on JOBID,
' PMLINEID and PMSECTIONID.
Namespace Silos.JobPMService_Details
''' <summary>
''' These are writable Public fields, not constants, so a change at runtime affects every reader of
''' the module.
''' </summary>
Public Module Fields
    Public PMLINEID As String = "PMLINEID"
    Public PMLINENAME As String = "PMLINENAME"
    Public PMSECTIONID As String = "PMSECTIONID"
    Public PMSECTIONNAME As String = "PMSECTIONNAME"
    Public JOBID As String = "JOBID"
    Public PMACTIONID As String = "PMACTIONID"
    Public CLEANACTIONTYPEID As String = "CLEANACTIONTYPEID"
    Public CHECKADJUSTACTIONTYPEID As String = "CHECKADJUSTACTIONTYPEID"
    Public REPLACEACTIONTYPEID As String = "REPLACEACTIONTYPEID"
    Public FURTHERACTIONTYPEID As String = "FURTHERACTIONTYPEID"
    Public ISCLEAN As String = "ISCLEAN"
    Public ISCHECKADJUST As String = "ISCHECKADJUST"
    Public ISREPLACE As String = "ISREPLACE"
    Public CLEANACTIONVALUE As String = "CLEANACTIONVALUE"
    Public CHECKACTIONVALUE As String = "CHECKACTIONVALUE"
    Public REPLACEACTIONVALUE As String = "REPLACEACTIONVALUE"
    Public FURTHERACTIONVALUE As String = "FURTHERACTIONVALUE"
    Public NOTES As String = "NOTES"

End Module
End Namespace
