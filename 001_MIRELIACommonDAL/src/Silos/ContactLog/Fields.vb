Namespace Silos.ContactLog
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its field's name. Being a Public variable rather than a Const, each one
    ''' can be reassigned at run time.
    ''' </summary>
    Public ACTIONBYUID As String = "ACTIONBYUID"
    Public ACTIONBYUSERINITIALS As String = "ACTIONBYUSERINITIALS"
    Public ACTIONDATE As String = "ACTIONDATE"
    Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
    Public ADDEDBYUSERINITIALS As String = "ADDEDBYUSERINITIALS"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    ''' <summary>
    ''' CLIENTID, CONTACTID, CONTACTLOGID and SUPPLIERID are the columns CacheItem.ApplyLinq filters
    ''' on. They are read as Integer?, so a null cell never matches a filter that is not Nothing.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public COMPLETEDBYUID As String = "COMPLETEDBYUID"
    Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
    Public CONTACTID As String = "CONTACTID"
    Public CONTACTLOGID As String = "CONTACTLOGID"
    Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
    Public CONTACTNAME As String = "CONTACTNAME"
    Public NOTES As String = "NOTES"
    Public SUBJECT As String = "SUBJECT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
