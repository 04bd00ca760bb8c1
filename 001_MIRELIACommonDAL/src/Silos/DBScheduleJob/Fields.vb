Namespace Silos.DBScheduleJob
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Column names used to read rows from MasterData, in upper case to match the result set.
    ''' </summary>
    Public BACKUPCONTAINERNAME As String = "BACKUPCONTAINERNAME"
    Public BACKUPFILEFOLDER As String = "BACKUPFILEFOLDER"
    Public BACKUPRETENTIONDAYS As String = "BACKUPRETENTIONDAYS"
    Public FROMDATABASENAME As String = "FROMDATABASENAME"
    Public FROMSERVERSHORTNAME As String = "FROMSERVERSHORTNAME"
    Public ISIMMEDIATE As String = "ISIMMEDIATE"
    ''' <summary>
    ''' JOBID can be matched against the JobID argument of Get and of ClearBlockedUntilDateTime's
    ''' Execute.
    ''' </summary>
    Public JOBID As String = "JOBID"
    Public JOBNAME As String = "JOBNAME"
    Public OPERATIONSUBTYPEID As String = "OPERATIONSUBTYPEID"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public REQUESTEDBYUID As String = "REQUESTEDBYUID"
    Public TODATABASENAME As String = "TODATABASENAME"
End Module
End Namespace
