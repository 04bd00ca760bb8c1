' Example: the scheduler's part for the data layer's background jobs. It logs in as the account its
' settings name, reads the jobs that are due (DBScheduleJob_TaskList), runs each through
' JobManager.Execute and prints each JobExecutionResult. Given job IDs on its command line, it runs
' those jobs at once instead.
Imports System.Configuration
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob_TaskList
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs

Module Program

    ''' <summary>
    ''' Exit codes: 1 when the connection or the task list read fails, 2 when at least one job ended
    ''' with AbortedWithCriticalError, otherwise 0.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim settings = ConfigurationManager.AppSettings
        CustomSV.InitialiseAPSV()
        APSV.AppNamespace = settings("AppNamespace")
        APSV.AppDisplayName = settings("AppDisplayName")
        APSV.AlertEmailAddress = settings("AlertEmailAddress")

        ' The login name joins the app namespace and the configured user name with an underscore,
        ' so namespace "App" and user name "Jobs" give "App_Jobs".
        Dim credentials As New AppDBCredentials With {.Server = settings("Server"), .Database = settings("Database"), .APPNAMESPACE = APSV.AppNamespace,
                                                      .UserName = $"{APSV.AppNamespace}_{settings("UserName")}", .Password = settings("Password")}
        APSV.DataLayer = New AppDBService(credentials)
        ' A failed connection prints its error and returns 1 before any job runs.
        If Not APSV.DataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
            Console.Error.WriteLine(APSV.DataLayer.DBConnection.ConnectionError)
            Return 1
        End If

        Dim failed = 0
        If args.Length > 0 Then
            For Each jobID In args
                ' CInt throws on a non-numeric argument, which ends the run before the IDs after
                ' it.
                failed += Report($"Job {jobID}", JobManager.Execute(jobID:=CInt(jobID)))
            Next
        Else
            ' The SchedulerID setting chooses whose due tasks are read.
            Dim taskList As CacheItem = APSV.DataLayer.DBScheduleJob_TaskList.Get(CInt(settings("SchedulerID")))
            If Not taskList.Success Then
                Console.Error.WriteLine(taskList.ExtendedErrorMessage)
                Return 1
            End If
            ' An empty list prints this notice, the loop runs zero times and the exit code is 0.
            If taskList.Data.Rows.Count = 0 Then Console.WriteLine("No job is due.")
            For Each task As DataRow In taskList.Data.Rows
                ' The schedule columns are read as nullable types, so a row without them passes
                ' Nothing for those arguments.
                failed += Report($"Job {task.Field(Of Integer)(Fields.JOBID)} '{task.Field(Of String)(Fields.JOBNAME)}' ({task.Field(Of String)(Fields.SCHEDULENAME)})",
                                 JobManager.Execute(jobID:=task.Field(Of Integer)(Fields.JOBID),
                                                    scheduleID:=task.Field(Of Integer?)(Fields.SCHEDULEID),
                                                    schedulerID:=task.Field(Of Integer?)(Fields.SCHEDULERID),
                                                    scheduleDateTime:=task.Field(Of Date?)(Fields.SCHEDULEDATETIME),
                                                    schedulerName:=task.Field(Of String)(Fields.SCHEDULERNAME),
                                                    scheduleName:=task.Field(Of String)(Fields.SCHEDULENAME)))
            Next
        End If
        Return If(failed = 0, 0, 2)
    End Function

    ''' <summary>
    ''' Prints one run's JobExecutionResult; 1 when the job did not complete.
    ''' </summary>
    Private Function Report(job As String, result As JobExecutionResult) As Integer
        Console.WriteLine($"{job}: {result.Result}")
        ' Each line of a multi-line error message is indented two spaces under the job's line.
        If Not String.IsNullOrEmpty(result.JobErrorMessage) Then Console.WriteLine("  " & result.JobErrorMessage.Replace(vbLf, vbLf & "  "))
        ' Only AbortedWithCriticalError counts as a failure, so any other status adds 0 even when
        ' it has an error message.
        Return If(result.Result = DAL.Constants.EventStatus.AbortedWithCriticalError, 1, 0)
    End Function

End Module
