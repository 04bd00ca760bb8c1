' Holds one Job_List query's nine filters together with the data loaded for them, builds the
' stored procedure parameters from those filters, and produces filtered copies for callers.
' API.Get sets the filters through the constructor, reads SQLParameters to run the query, and then
' calls ApplyLinq on whichever entry it chose. ApplyLinq narrows the cached rows by six of the
' filters and keeps the cached FromDate, ToDate and JobStatusID, which API.Get reuses only on an
' exact match.
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Collections.Generic
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Job_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property ClientID As Integer?
    Public Property JobNumber As Integer?
    Public Property JobStatusID As Integer?
    Public Property JobTypeID As Integer?
    Public Property MachineID As Integer?
    Public Property MainRegionID As Integer?
    Public Property MinEngineerUID As Integer?
    ''' <summary>
    ''' Builds a new list of nine input parameters on each read, one per filter; a filter of Nothing
    ''' is handed to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim p = New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate),
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                ParameterHelper.CreateParameter("JobNumber", SqlDbType.Int, ParameterDirection.Input, JobNumber),
                ParameterHelper.CreateParameter("JobStatusID", SqlDbType.Int, ParameterDirection.Input, JobStatusID),
                ParameterHelper.CreateParameter("JobTypeID", SqlDbType.Int, ParameterDirection.Input, JobTypeID),
                ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID),
                ParameterHelper.CreateParameter("MainRegionID", SqlDbType.Int, ParameterDirection.Input, MainRegionID),
                ParameterHelper.CreateParameter("MinEngineerUID", SqlDbType.Int, ParameterDirection.Input, MinEngineerUID)}
            Return p
        End Get
    End Property
    ''' <summary>
    ''' A separate list holding a fresh copy of the nine SQL parameters; ApplyLinq only checks that
    ''' it is not empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim p As New List(Of SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property

    Public Sub New()
        'THIS NEW() IS REQUIRED FOR CacheExpiryCheck Since serialization is not occurring there
    End Sub

    Public Sub New(FromDate As Date?, ToDate As Date?, ClientID As Integer?, JobNumber As Integer?, JobStatusID As Integer?, JobTypeID As Integer?, MachineID As Integer?, MainRegionID As Integer?, MinEngineerUID As Integer?)
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.ClientID = ClientID
        Me.JobNumber = JobNumber
        Me.JobStatusID = JobStatusID
        Me.JobTypeID = JobTypeID
        Me.MachineID = MachineID
        Me.MainRegionID = MainRegionID
        Me.MinEngineerUID = MinEngineerUID
    End Sub

    ''' <summary>
    ''' Returns a new CacheItem rather than changing this one, so the cached MasterData stays whole
    ''' for later requests.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, JobNumber As Integer?, JobTypeID As Integer?, MachineID As Integer?, MainRegionID As Integer?, MinEngineerUID As Integer?) As CacheItem
        'Processing is important in the following function for LINQ optimisation
        Dim returnCacheItem As New CacheItem(FromDate, ToDate, Me.ClientID, Me.JobNumber, JobStatusID, Me.JobTypeID, Me.MachineID, Me.MainRegionID, Me.MinEngineerUID)
        'setting filters for return (passed from the caller...i.e. via API.Get)...
        '   the filters below are in the CacheItem class...
        returnCacheItem.ClientID = ClientID
        ' These caller values, with ClientID above, replace the cached filters, because API.Get
        ' may reuse an entry loaded with Nothing for a filter the caller now sets.
        returnCacheItem.JobNumber = JobNumber
        returnCacheItem.JobTypeID = JobTypeID
        returnCacheItem.MachineID = MachineID
        returnCacheItem.MainRegionID = MainRegionID
        returnCacheItem.MinEngineerUID = MinEngineerUID
        '250313 v4312 added below...
        returnCacheItem.CacheItemID = Me.CacheItemID
        returnCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        returnCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        returnCacheItem.ProcName = Me.ProcName
        returnCacheItem.RootName = Me.RootName
        returnCacheItem.RootDisplayName = Me.RootDisplayName
        returnCacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            'filter on the above filters (good to sort for returnDat so that master could remain intact)
            Dim returnDat As IEnumerable(Of DataRow)
            Try
                ' A filter of Nothing passes every row, and a set filter keeps only rows whose
                ' column, read by its Fields name, equals it. Example: ClientID 5 and JobTypeID 2
                ' with the rest Nothing keeps the rows with CLIENTID 5 and JOBTYPEID 2.
                returnDat = Me.MasterData.AsEnumerable.Where(Function(row)
                                                                 Return If(returnCacheItem.ClientID Is Nothing,
                                                                        True, returnCacheItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = returnCacheItem.ClientID) AndAlso
                                                                 If(returnCacheItem.JobNumber Is Nothing,
                                                                     True, returnCacheItem.JobNumber IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.JOBNUMBER) = returnCacheItem.JobNumber) AndAlso
                            If(returnCacheItem.JobTypeID Is Nothing,
                                            True, returnCacheItem.JobTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.JOBTYPEID) = returnCacheItem.JobTypeID) AndAlso
                         If(returnCacheItem.MachineID Is Nothing,
                                            True, returnCacheItem.MachineID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MACHINEID) = returnCacheItem.MachineID) AndAlso
                         If(returnCacheItem.MainRegionID Is Nothing,
                                            True, returnCacheItem.MainRegionID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MAINREGIONID) = returnCacheItem.MainRegionID) AndAlso
                                         If(returnCacheItem.MinEngineerUID Is Nothing,
                                            True, returnCacheItem.MinEngineerUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MINENGINEERUID) = returnCacheItem.MinEngineerUID)
                                                             End Function).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Job_List", ex)
            End Try

            ' Where is lazy, so the row test first runs here, outside the Try above; Count and
            ' CopyToDataTable each enumerate the rows.
            If returnDat IsNot Nothing AndAlso returnDat.Count > 0 Then
                returnCacheItem.MasterData = returnDat.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches an empty
                ' Clone with the same columns is returned instead.
                returnCacheItem.MasterData = Me.MasterData.Clone
            End If

        Else
            ' Copy rather than MasterData itself, so the caller cannot alter the cached table.
            returnCacheItem.MasterData = Me.MasterData.Copy
        End If
        Return returnCacheItem
    End Function

End Class
End Namespace
