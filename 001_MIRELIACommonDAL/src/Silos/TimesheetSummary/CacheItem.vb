' Describes one cached timesheet summary query, whose only criterion is an optional JobID that the
' API class passes to the stored procedure; loaded rows are stored in the inherited MasterData.
' The Fields module names the result columns.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Imports System.Data
Imports System.Data.SqlClient

Namespace Silos.TimesheetSummary

Public Class CacheItem

    Inherits MIRELIA.Common.DAL.Framework.CacheItem

    Public Property JobID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Dim mySqlParameters As New List(Of SqlParameter)

            ' Always exactly one parameter named JobID, built afresh on each read; a Nothing JobID
            ' is still handed to ParameterHelper.CreateParameter.
            mySqlParameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

            Return mySqlParameters

        End Get
    End Property

    ''' <summary>
    ''' A separate new list holding the same single parameter as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim myLinqParameters As New List(Of SqlParameter)

            myLinqParameters.AddRange(SQLParameters)

            Return myLinqParameters

        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal JobID As Integer?)

        Me.JobID = JobID

    End Sub

End Class

Public Module Fields

    Public ENGINEERUID As String = "ENGINEERUID"

    Public ISREPORTISSUEDTEXT As String = "ISREPORTISSUEDTEXT"

    Public JOBENGINEERID As String = "JOBENGINEERID"

    Public JOBID As String = "JOBID"

    Public TOTALTRAVELHOURSTEXT As String = "TOTALTRAVELHOURSTEXT"

    Public TOTALWORKHOURSTEXT As String = "TOTALWORKHOURSTEXT"

    Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"

End Module

End Namespace
