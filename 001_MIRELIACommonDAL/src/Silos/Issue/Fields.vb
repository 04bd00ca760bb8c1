' Column names for issue records, each string equal to its own name, so callers can refer to
' result columns without repeating literals. They are Public module variables rather than
' constants, so any caller can reassign them.
Namespace Silos.Issue
    Public Module Fields

        ''' <summary>
        ''' Names are kept in alphabetical order; the calculated-field names at the end form a
        ''' separate group outside that order.
        ''' </summary>
        Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"

        Public ADDEDDATETIME As String = "ADDEDDATETIME"

        Public CLIENTID As String = "CLIENTID"

        Public CLIENTNAME As String = "CLIENTNAME"

        Public COMPLETEDDATE As String = "COMPLETEDDATE"

        Public DUEDATE As String = "DUEDATE"

        Public ISCOMPLETE As String = "ISCOMPLETE"

        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"

        Public ISSUEDETAILS As String = "ISSUEDETAILS"

        Public ISSUEFULLTITLE As String = "ISSUEFULLTITLE"

        Public ISSUEID As String = "ISSUEID"

        Public ISSUENUMBER As String = "ISSUENUMBER"

        Public ISSUESTATUSNAME As String = "ISSUESTATUSNAME"

        Public ISSUETITLE As String = "ISSUETITLE"

        Public MACHINEFULLNAME As String = "MACHINEFULLNAME"

        Public MACHINEID As String = "MACHINEID"

        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

        'calculated fields

        Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"

        Public COMPLETEDBYUSERDISPLAYNAME As String = "COMPLETEDBYUSERDISPLAYNAME"

    End Module
End Namespace
