Namespace Silos.Timesheet
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the upper-case name of a result column. The Timesheet CacheItem's ApplyLinq
    ''' reads ENGINEERUID, JOBID and TIMESHEETID by these strings, so each value must match its
    ''' column name.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public ENGINEERUID As String = "ENGINEERUID"
    Public JOBID As String = "JOBID"
    Public MACHINEID As String = "MACHINEID"
    Public TIMEIN As String = "TIMEIN"
    Public TIMEINTIME As String = "TIMEINTIME"
    Public TIMEOUT As String = "TIMEOUT"
    Public TIMEOUTTIME As String = "TIMEOUTTIME"
    Public TIMESHEETDATE As String = "TIMESHEETDATE"
    Public TIMESHEETID As String = "TIMESHEETID"
    Public TRAVELHOURS As String = "TRAVELHOURS"
    Public TRAVELHOURSTIME As String = "TRAVELHOURSTIME"
    Public WORKHOURS As String = "WORKHOURS"
    Public WORKHOURSTIME As String = "WORKHOURSTIME"
End Module
End Namespace
