' Holds the upper-case column names used for job data, each field's value being its own name.
Namespace Silos.Job

  Public Module Fields

    ''' <summary>
    ''' These are Public variables rather than Const, so any code can reassign one and change the
    ''' name for every reader; keep each value identical to its field name.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTORDERNUMBER As String = "CLIENTORDERNUMBER"
    Public COANO As String = "COANO"
    Public COUNTISSUES As String = "COUNTISSUES"
    Public CREATEDDATETIME As String = "CREATEDDATETIME"
    Public DEFAULTENGINEERUID As String = "DEFAULTENGINEERUID"
    Public FULLJOBNUMBER As String = "FULLJOBNUMBER"
    Public GENERALCOMMENTS As String = "GENERALCOMMENTS"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public ISJOBCLOSED As String = "ISJOBCLOSED"
    Public ISNEWPMSERVICE As String = "ISNEWPMSERVICE"
    Public ISNOTCLOSED As String = "ISNOTCLOSED"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public ISNOTCOMPLETEANDPMSERVICE As String = "ISNOTCOMPLETEANDPMSERVICE"
    Public ISNOTCOMPLETEANDSERVICE As String = "ISNOTCOMPLETEANDSERVICE"
    Public ISREPAIR As String = "ISREPAIR"
    Public ISSOFTWAREUPGRADE As String = "ISSOFTWAREUPGRADE"
    Public ISWARRANTY As String = "ISWARRANTY"
    Public JOBCLOSEDBYUID As String = "JOBCLOSEDBYUID"
    Public JOBCLOSEDDATE As String = "JOBCLOSEDDATE"
    Public JOBDATE As String = "JOBDATE"
    ''' <summary>
    ''' VB names ignore case, so JOBID shares its name with the JobID property of CacheItem and the
    ''' JobID parameters of API; inside those members the local or class name wins, and code there
    ''' must write Fields.JOBID to reach this one.
    ''' </summary>
    Public JOBID As String = "JOBID"
    Public JOBNUMBER As String = "JOBNUMBER"
    Public JOBPMSERVICECOUNT As String = "JOBPMSERVICECOUNT"
    Public JOBSTATUSID As String = "JOBSTATUSID"
    Public JOBSTATUSNAME As String = "JOBSTATUSNAME"
    Public JOBTYPEID As String = "JOBTYPEID"
    Public JOBTYPENAME As String = "JOBTYPENAME"
    Public LADDER As String = "LADDER"
    ''' <summary>
    ''' Each MACHINE-prefixed name is a different string from its unprefixed counterpart such as
    ''' COANO or LADDER, so the two must not be swapped when reading a row.
    ''' </summary>
    Public MACHINECOANO As String = "MACHINECOANO"
    Public MACHINECONTROLSYSTEMNAME As String = "MACHINECONTROLSYSTEMNAME"
    Public MACHINEFULLNAME As String = "MACHINEFULLNAME"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINELADDER As String = "MACHINELADDER"
    Public MACHINEMAINASOFTWARE As String = "MACHINEMAINASOFTWARE"
    Public MACHINEMAINBSOFTWARE As String = "MACHINEMAINBSOFTWARE"
    Public MACHINENCCONTROLUNIT As String = "MACHINENCCONTROLUNIT"
    Public MACHINENCMODEL As String = "MACHINENCMODEL"
    Public MACHINENCSERIALNO As String = "MACHINENCSERIALNO"
    Public MACHINEOEMNO As String = "MACHINEOEMNO"
    Public MAINASOFTWARE As String = "MAINASOFTWARE"
    Public MAINBSOFTWARE As String = "MAINBSOFTWARE"
    Public NCCONTROLUNIT As String = "NCCONTROLUNIT"
    Public NCMODEL As String = "NCMODEL"
    Public NCSERIALNO As String = "NCSERIALNO"
    Public NOTES As String = "NOTES"
    Public OEMNO As String = "OEMNO"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WARRANTYENDDATE As String = "WARRANTYENDDATE"
    Public WARRANTYSTARTDATE As String = "WARRANTYSTARTDATE"
    ''' <summary>
    ''' This entry breaks the alphabetical order of the others; lookups go by name, so position has
    ''' no effect.
    ''' </summary>
    Public JOBCREATEDBYUSERDISPLAYNAME As String = "JOBCREATEDBYUSERDISPLAYNAME"

  End Module

End Namespace
