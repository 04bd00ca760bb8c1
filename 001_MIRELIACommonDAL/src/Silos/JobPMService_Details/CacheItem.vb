' Holds one cached set of job PM service detail rows along with three optional keys: job, PM line
' and PM section. The keys feed the stored procedure as parameters and also filter the cached rows
' in memory. ApplyLinq builds a new item that takes this item's cache metadata and only the rows
' matching the given keys, leaving this item's table untouched. It reads MasterData, so this item
' must already hold loaded data.
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.JobPMService_Details
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property JobID As Integer?
    Public Property PMLineID As Integer?
    Public Property PMSectionID As Integer?

    ''' <summary>
    ''' Built anew on each read, so adding the list to a command never reuses a parameter object
    ''' that another collection already owns.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            params.Add(ParameterHelper.CreateParameter("PMLineID", SqlDbType.Int, ParameterDirection.Input, PMLineID))
            params.Add(ParameterHelper.CreateParameter("PMSectionID", SqlDbType.Int, ParameterDirection.Input, PMSectionID))
            Return params
        End Get
    End Property
    
    ''' <summary>
    ''' Always holds the same three entries as SQLParameters, so the count check in ApplyLinq passes
    ''' for this type.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
    
    Public Sub New()
    
    End Sub

    Public Sub New(JobID As Integer?, PMLineID As Integer?, PMSectionID As Integer?)
    
        Me.JobID = JobID
        Me.PMLineID = PMLineID
        Me.PMSectionID = PMSectionID
        
    End Sub

    ''' <summary>
    ''' A Nothing key matches every row; for example, ApplyLinq(5, Nothing, Nothing) keeps every row
    ''' whose JOBID is 5, across any line or section.
    ''' </summary>
    Public Function ApplyLinq(JobID As Integer?, PMLineID As Integer?, PMSectionID As Integer?) As CacheItem
        Dim returnObject As New CacheItem(Me.JobID, Me.PMLineID, Me.PMSectionID)
        returnObject.JobID = JobID
        returnObject.PMLineID = PMLineID
        returnObject.PMSectionID = PMSectionID
        
        ' Parameters, QueryTimeout and MaxRows are not carried over to the new item.
        With Me
            returnObject.CacheItemID = .CacheItemID
            returnObject.CacheExpiryMins = .CacheExpiryMins
            returnObject.ExpiryDateTime = .ExpiryDateTime
            returnObject.ProcName = .ProcName
            returnObject.RootName = .RootName
            returnObject.RootDisplayName = .RootDisplayName
            returnObject.IsMaxRows = .IsMaxRows
         End With

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A row whose column is DBNull yields Nothing from Field, which never equals a set
                ' key, so that row passes only when that key is Nothing.
                rows = (From row In MasterData WHERE ((returnObject.JobID Is Nothing OrElse (returnObject.JobID IsNot Nothing AndAlso row.Field(Of Integer?) (Fields.JOBID) = returnObject.JobID))) AndAlso ((returnObject.PMLineID Is Nothing OrElse (returnObject.PMLineID IsNot Nothing AndAlso row.Field(Of Integer?) (Fields.PMLINEID) = returnObject.PMLineID))) AndAlso ((returnObject.PMSectionID Is Nothing OrElse (returnObject.PMSectionID IsNot Nothing AndAlso row.Field(Of Integer?) (Fields.PMSECTIONID) = returnObject.PMSectionID))) Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for JobPMService_Details", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches, the new item
            ' gets a clone with the columns but no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                returnObject.MasterData = rows.CopyToDataTable
            Else
                returnObject.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates the rows as well, so the two items never share one table.
            returnObject.MasterData = Me.MasterData.Copy
        End If
        
        Return returnObject
    End Function

End Class
End Namespace
