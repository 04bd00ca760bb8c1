Namespace Silos.ErrorLog
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' These strings look up columns in the MasterData table from usp_System_GetErrorLog. When no
    ''' column matches the exact case, DataTable falls back to a case-insensitive name match.
    ''' </summary>
    Public DETAILS As String = "DETAILS"
    Public ERRORDATETIME As String = "ERRORDATETIME"
    Public ERRORLOGID As String = "ERRORLOGID"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ERRORNUMBER As String = "ERRORNUMBER"
    Public ERRORTYPEID As String = "ERRORTYPEID"
    Public ERRORTYPENAME As String = "ERRORTYPENAME"
    Public EVENTNAME As String = "EVENTNAME"
    Public EXCEPTIONTEXT As String = "EXCEPTIONTEXT"
    Public EXECUTIONTIME As String = "EXECUTIONTIME"
    Public LOGINNAME As String = "LOGINNAME"
    Public MACHINENAME As String = "MACHINENAME"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public ROWCOUNT As String = "ROWCOUNT"
    Public USERERRORMESSAGE As String = "USERERRORMESSAGE"
End Module
End Namespace
