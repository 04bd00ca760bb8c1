' Names the Job_List result columns as strings, so code that reads rows refers to each column from
' one place.
Namespace Silos.Job_List
Public Module Fields
    ''' <summary>
    ''' ApplyLinq reads CLIENTID, JOBNUMBER, JOBTYPEID, MACHINEID, MAINREGIONID and MINENGINEERUID
    ''' by these names, so each must equal a column name in the loaded table.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public FULLJOBNUMBER As String = "FULLJOBNUMBER"
    Public JOBDATE As String = "JOBDATE"
    Public JOBID As String = "JOBID"
    Public JOBNUMBER As String = "JOBNUMBER"
    Public JOBSTATUSID As String = "JOBSTATUSID"
    Public JOBSTATUSNAME As String = "JOBSTATUSNAME"
    Public JOBTYPEID As String = "JOBTYPEID"
    Public JOBTYPENAME As String = "JOBTYPENAME"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public MAINREGIONID As String = "MAINREGIONID"
    Public MAINREGIONNAME As String = "MAINREGIONNAME"
    Public MINENGINEERUID As String = "MINENGINEERUID"
    Public SERIALNO As String = "SERIALNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public MINENGINEERUSERDISPLAYNAME As String = "MINENGINEERUSERDISPLAYNAME"
End Module
End Namespace
