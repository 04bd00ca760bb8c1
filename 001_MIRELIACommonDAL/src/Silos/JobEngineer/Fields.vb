' Column names read from job-engineer result rows, and ApplyLinq matches JOBENGINEERID and JOBID
' by these strings. They are public fields, not constants, so assigning one changes every lookup
' that uses it.
Namespace Silos.JobEngineer

    Public Module Fields
        Public ACCEPTANCECUSTOMERCONTACTID As String = "ACCEPTANCECUSTOMERCONTACTID"
        Public CUSTOMERREMARKS As String = "CUSTOMERREMARKS"
        Public ENGINEERREMARKS As String = "ENGINEERREMARKS"
        Public ENGINEERUID As String = "ENGINEERUID"
        Public ISMACHINEFULLYOPERATIONAL As String = "ISMACHINEFULLYOPERATIONAL"
        Public ISSAFETYFUNCTIONSOPERATIONAL As String = "ISSAFETYFUNCTIONSOPERATIONAL"
        Public JOBENGINEERID As String = "JOBENGINEERID"
        Public JOBID As String = "JOBID"
        Public REPORTISSUEDATE As String = "REPORTISSUEDATE"
        Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"
    End Module

End Namespace
