Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Timesheet
''' <summary>
''' Cache entry for usp_GetTimesheet; keyed by EngineerUID, JobID, TimesheetID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property EngineerUID As Integer?
    Public Property JobID As Integer?
    Public Property TimesheetID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.Input, EngineerUID))
            params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            params.Add(ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.Input, TimesheetID))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    Public Sub New(EngineerUID As Integer?, JobID As Integer?, TimesheetID As Integer?)
        Me.New()
        Me.EngineerUID = EngineerUID
        Me.JobID = JobID
        Me.TimesheetID = TimesheetID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(EngineerUID As Integer?, JobID As Integer?, TimesheetID As Integer?) As CacheItem
        Dim rtn As New CacheItem(EngineerUID, JobID, TimesheetID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where (EngineerUID Is Nothing OrElse row.Field(Of Integer?)(Fields.ENGINEERUID).Equals(EngineerUID)) AndAlso
                          (JobID Is Nothing OrElse row.Field(Of Integer?)(Fields.JOBID).Equals(JobID)) AndAlso
                          (TimesheetID Is Nothing OrElse row.Field(Of Integer?)(Fields.TIMESHEETID).Equals(TimesheetID))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
