' Names the columns of the issue-list result set, each value matching its field name, for lookups
' such as the row.Field calls in CacheItem.ApplyLinq.
Namespace Silos.Issue_List
Public Module Fields
    ''' <summary>
    ''' These are public variables rather than constants, so an assignment anywhere changes the
    ''' column that every later lookup uses.
    ''' </summary>
    Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPLETEDDATE As String = "COMPLETEDDATE"
    Public DUEDATE As String = "DUEDATE"
    Public FULLJOBNUMBER As String = "FULLJOBNUMBER"
    Public HASJOB As String = "HASJOB"
    Public HASNOJOB As String = "HASNOJOB"
    Public ISSUEDETAILS As String = "ISSUEDETAILS"
    Public ISSUEID As String = "ISSUEID"
    Public ISSUENUMBER As String = "ISSUENUMBER"
    Public ISSUESTATUSNAME As String = "ISSUESTATUSNAME"
    Public ISSUETITLE As String = "ISSUETITLE"
    Public JOBDATE As String = "JOBDATE"
    Public JOBID As String = "JOBID"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public REGIONID As String = "REGIONID"
    Public REGIONNAME As String = "REGIONNAME"
    Public SERIALNO As String = "SERIALNO"
    Public SHORTISSUETITLE As String = "SHORTISSUETITLE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    ''' <summary>
    ''' CacheItem sends FilterIssueStatusID as a SQL parameter, but its row filter does not read
    ''' this column.
    ''' </summary>
    Public FILTERISSUESTATUSID As String = "FILTERISSUESTATUSID"
    Public COMPLETEDBYUSERDISPLAYNAME As String = "COMPLETEDBYUSERDISPLAYNAME"
    Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"
End Module
End Namespace
