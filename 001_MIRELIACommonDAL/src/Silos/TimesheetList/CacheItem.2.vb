' Describes one cached timesheet list query: a date range and four optional ID filters become
' stored procedure parameters, and the loaded rows live in the inherited MasterData table.
' ApplyLinq derives a new item from an existing one. It keeps the dates and cache settings,
' replaces the four ID filters and narrows the cached rows in memory instead of querying again.
' The Fields module supplies the column names that this filtering reads.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data
Imports System.Data.SqlClient

Namespace Silos.TimesheetList

Public Class CacheItem

    Inherits MIRELIA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' FromDate and ToDate are only sent to the stored procedure; ApplyLinq copies them into the
    ''' derived item but never filters rows by date.
    ''' </summary>
    Public Property FromDate As Date?

    Public Property ToDate As Date?

    ''' <summary>
    ''' The four ID filters are sent to the stored procedure and also drive ApplyLinq, where Nothing
    ''' means no filter on that column.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property EngineerUID As Integer?
    Public Property JobNumber As Integer?
    Public Property MachineID As Integer?

    ''' <summary>
    ''' Builds a new list of six input parameters on every read, named after the properties, so each
    ''' read yields a separate list; Nothing values are handed to ParameterHelper.CreateParameter
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Dim mySqlParameters As New List(Of SqlParameter)

            mySqlParameters.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))

            mySqlParameters.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))

            mySqlParameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            mySqlParameters.Add(ParameterHelper.CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.Input, EngineerUID))
            mySqlParameters.Add(ParameterHelper.CreateParameter("JobNumber", SqlDbType.Int, ParameterDirection.Input, JobNumber))
            mySqlParameters.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))

            Return mySqlParameters

        End Get
    End Property

    ''' <summary>
    ''' Copies the SQL parameter list into another new list, so it holds the same six entries;
    ''' ApplyLinq only checks that it is non-empty before filtering.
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

    ''' <summary>
    ''' Sets all six criteria only; the inherited cache settings are left for the caller to fill, as
    ''' ApplyLinq does.
    ''' </summary>
    Public Sub New(ByVal FromDate As Date?, ByVal ToDate As Date?, ByVal ClientID As Integer?, ByVal EngineerUID As Integer?, ByVal JobNumber As Integer?, ByVal MachineID As Integer?)

        Me.FromDate = FromDate

        Me.ToDate = ToDate

        Me.ClientID = ClientID
        Me.EngineerUID = EngineerUID
        Me.JobNumber = JobNumber
        Me.MachineID = MachineID

    End Sub

    ''' <summary>
    ''' Returns a new item whose four ID filters are the arguments rather than this item's, with
    ''' dates and cache settings copied. An argument of Nothing matches every row, and a value keeps
    ''' only rows whose column equals it. For example, ClientID 5 with the rest Nothing keeps rows
    ''' where CLIENTID is 5, whatever their other IDs. This item's MasterData is read but not
    ''' changed.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal EngineerUID As Integer?, ByVal JobNumber As Integer?, ByVal MachineID As Integer?) As CacheItem

        Dim myCacheItem As New CacheItem(Me.FromDate, Me.ToDate, Me.ClientID, Me.EngineerUID, Me.JobNumber, Me.MachineID)

        myCacheItem.ClientID = ClientID
        myCacheItem.EngineerUID = EngineerUID
        myCacheItem.JobNumber = JobNumber
        myCacheItem.MachineID = MachineID

        myCacheItem.CacheItemID = Me.CacheItemID
        myCacheItem.CacheExpiryMins = Me.CacheExpiryMins

        myCacheItem.ExpiryDateTime = Me.ExpiryDateTime

        myCacheItem.ProcName = Me.ProcName

        myCacheItem.RootName = Me.RootName
        myCacheItem.RootDisplayName = Me.RootDisplayName

        ' A truncated source stays flagged on the derived item, since rows filtered from it may
        ' also be incomplete.
        myCacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim rows As IEnumerable(Of DataRow)

            Try

                ' Rows whose column is null never match a set filter, because comparing Integer?
                ' values with a null side yields Nothing, which the Where clause treats as False.
                rows = From row In Me.MasterData
                                 Where (If(myCacheItem.ClientID Is Nothing, True, If(Not myCacheItem.ClientID.HasValue, False, row.Field(Of Integer?)(Fields.CLIENTID) = myCacheItem.ClientID))) AndAlso
                                       (If(myCacheItem.EngineerUID Is Nothing, True, If(Not myCacheItem.EngineerUID.HasValue, False, row.Field(Of Integer?)(Fields.ENGINEERUID) = myCacheItem.EngineerUID))) AndAlso
                                       (If(myCacheItem.JobNumber Is Nothing, True, If(Not myCacheItem.JobNumber.HasValue, False, row.Field(Of Integer?)(Fields.JOBNUMBER) = myCacheItem.JobNumber))) AndAlso
                                       (If(myCacheItem.MachineID Is Nothing, True, If(Not myCacheItem.MachineID.HasValue, False, row.Field(Of Integer?)(Fields.MACHINEID) = myCacheItem.MachineID)))
                                 Select row

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for TimesheetList", ex)

            End Try

            ' CopyToDataTable throws on an empty sequence, so a filter with no matches takes an
            ' empty table with the source's columns instead.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then

                ' CopyToDataTable builds a new table from the matched rows, so later changes to it
                ' do not touch the cached source.
                myCacheItem.MasterData = rows.CopyToDataTable()

            Else

                'linq requirements not met

                myCacheItem.MasterData = Me.MasterData.Clone 'copy table structure but not rows

            End If

        Else

            'no linq requirements

            myCacheItem.MasterData = Me.MasterData.Copy

        End If

        Return myCacheItem

    End Function

End Class

''' <summary>
''' Column names in the result table; DataRow.Field throws if one that ApplyLinq uses (CLIENTID,
''' ENGINEERUID, JOBNUMBER, MACHINEID) is not a column of MasterData.
''' </summary>
Public Module Fields

    Public CLIENTID As String = "CLIENTID"

    Public CLIENTNAME As String = "CLIENTNAME"

    Public ENGINEERUID As String = "ENGINEERUID"

    Public FULLJOBNUMBER As String = "FULLJOBNUMBER"

    Public JOBNUMBER As String = "JOBNUMBER"

    Public JOBTYPENAME As String = "JOBTYPENAME"

    Public MACHINEFULLNAME As String = "MACHINEFULLNAME"

    Public MACHINEID As String = "MACHINEID"

    Public TIMEIN As String = "TIMEIN"

    Public TIMEOUT As String = "TIMEOUT"

    Public TIMESHEETDATE As String = "TIMESHEETDATE"

    Public TIMESHEETID As String = "TIMESHEETID"

    Public TRAVELHOURSTEXT As String = "TRAVELHOURSTEXT"

    Public WORKHOURSTEXT As String = "WORKHOURSTEXT"

    Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"

End Module

End Namespace
