' Filters a cached timesheet list by client, engineer, job and machine. ApplyLinq obtains a copy
' of the entry through MyClone, keeps only the MasterData rows that all four per-row predicates
' accept, and stores them as the copy's DynamicData. A predicate passes every row when its
' parameter has no value. When the parameter has a value, it rejects any row whose column is null
' or empty. Client IDs are compared as values, and the other three as text.
Option Strict Off
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.TimesheetList
Partial Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' With ClientID 7 and the other three Nothing, only rows whose CLIENTID equals 7 survive; with
    ''' all four Nothing, every MasterData row is copied.
    ''' </summary>
    Public Overloads Function ApplyLinq(Optional ClientID As Integer? = Nothing,
                                        Optional EngineerUID As Integer? = Nothing,
                                        Optional JobNumber As Integer? = Nothing,
                                        Optional MachineID As Integer? = Nothing) As CacheItem

        Dim retVal As CacheItem
        Dim dataRows As IEnumerable(Of DataRow)

        retVal = MyClone()

        ' The query is deferred, so the predicates run once for Any and again for CopyToDataTable.
        dataRows = (From row As DataRow In MasterData
                    Where(OnParamClientIDLinq(ClientID, row)) AndAlso
                         (OnParamEngineerUIDLinq(EngineerUID, row)) AndAlso
                         (OnParamJobNumberLinq(JobNumber, row)) AndAlso
                         (OnParamMachineIDLinq(MachineID, row))
                    Select row)


        If dataRows.Any Then
            retVal.DynamicData = dataRows.CopyToDataTable
        Else
            ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is
            ' an empty table with MasterData's columns.
            retVal.DynamicData = MasterData.Clone
        End If

        Return retVal

    End Function

    Private Function OnParamClientIDLinq(ByVal ClientID As Integer?, ByVal Item As DataRow) As Boolean
        Dim retVal As Boolean

        retVal = True
        '---------------------------------------------------------------------------
        'Check for CLIENTID exact match on the cache result within the linq result
        '---------------------------------------------------------------------------
        If ClientID.HasValue Then
            ' Checks IsNull explicitly, while the other filters rely on a DBNull cell converting
            ' to an empty string.
            If Not Item.IsNull("CLIENTID") AndAlso Not String.IsNullOrEmpty(Item("CLIENTID").ToString) Then
                ' Under Option Strict Off this is a late-bound comparison of the cell's object
                ' value with the integer, not a text comparison.
                retVal = Item("CLIENTID") = ClientID.Value
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' The engineer filter reads the ENGINEERUID column.
    ''' </summary>
    Private Function OnParamEngineerUIDLinq(ByVal EngineerUID As Integer?, ByVal Item As DataRow) As Boolean
        Dim retVal As Boolean

        retVal = True
        '---------------------------------------------------------------------------
        'Check for ENGINEERUID exact match on the cache result within the linq result
        '---------------------------------------------------------------------------
        If EngineerUID.HasValue Then
            If Not String.IsNullOrEmpty(Item("ENGINEERUID").ToString) Then
                ' Compares text, so the cell must render exactly as the number does: a cell of 42
                ' matches 42, but a text cell holding 042 does not.
                retVal = (Item("ENGINEERUID").ToString = EngineerUID.ToString)
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' The job filter reads the JOBNUMBER column.
    ''' </summary>
    Private Function OnParamJobNumberLinq(ByVal JobNumber As Integer?, ByVal Item As DataRow) As Boolean
        Dim retVal As Boolean

        retVal = True
        '---------------------------------------------------------------------------
        'Check for JOBNUMBER exact match on the cache result within the linq result
        '---------------------------------------------------------------------------
        If JobNumber.HasValue Then
            If Not String.IsNullOrEmpty(Item("JOBNUMBER").ToString) Then
                ' Follows the same textual rule as the engineer filter, so a job number stored
                ' with leading zeros or padding is rejected.
                retVal = (Item("JOBNUMBER").ToString = JobNumber.ToString)
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

    Private Function OnParamMachineIDLinq(ByVal MachineID As Integer?, ByVal Item As DataRow) As Boolean
        Dim retVal As Boolean

        retVal = True
        '---------------------------------------------------------------------------
        'Check for MACHINEID exact match on the cache result within the linq result
        '---------------------------------------------------------------------------
        If MachineID.HasValue Then
            If Not String.IsNullOrEmpty(Item("MACHINEID").ToString) Then
                ' The row passes only when MACHINEID renders exactly as MachineID.ToString.
                retVal = (Item("MACHINEID").ToString = MachineID.ToString)
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

End Class
End Namespace
