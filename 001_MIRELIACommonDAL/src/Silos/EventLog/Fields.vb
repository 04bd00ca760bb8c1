Namespace Silos.EventLog
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its own name, and rows are read by these strings, so a renamed column must
    ''' be renamed here too. They are Public fields, not constants, so any code can reassign them.
    ''' </summary>
    Public ENDDATETIME As String = "ENDDATETIME"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
    Public EVENTTYPEID As String = "EVENTTYPEID"
    Public EVENTTYPENAME As String = "EVENTTYPENAME"
    ''' <summary>
    ''' Save has no parameter for this column; EventLog_Complete.Execute is the call that passes a
    ''' JobErrorMessage.
    ''' </summary>
    Public JOBERRORMESSAGE As String = "JOBERRORMESSAGE"
    Public JOBID As String = "JOBID"
    Public JOBNAME As String = "JOBNAME"
    Public NOTES As String = "NOTES"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public REQUESTEDBYNAME As String = "REQUESTEDBYNAME"
    Public REQUESTEDBYUID As String = "REQUESTEDBYUID"
    Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
    Public STARTDATETIME As String = "STARTDATETIME"
End Module
End Namespace
