Namespace Silos.EventLog_List
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its field's name. These are Public module variables rather than Const, so
    ''' an assignment anywhere changes the column name every reader looks up.
    ''' </summary>
    Public BLOCKEDUNTILDATETIME As String = "BLOCKEDUNTILDATETIME"
    Public ENDDATETIME As String = "ENDDATETIME"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
    Public EVENTTYPENAME As String = "EVENTTYPENAME"
    Public JOBID As String = "JOBID"
    Public JOBNAME As String = "JOBNAME"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
    Public SHORTJOBERRORMESSAGE As String = "SHORTJOBERRORMESSAGE"
    Public SHORTNOTES As String = "SHORTNOTES"
    Public STARTDATETIME As String = "STARTDATETIME"
End Module
End Namespace
