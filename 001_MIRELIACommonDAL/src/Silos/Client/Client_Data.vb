' Clears cached query results across the data layer and derives narrowed client query results in
' memory. CacheExpiry empties the shared CacheItemList of the client entity and of many related
' entities, with one routine for saves and one for deletes. CacheItem holds four search criteria
' for a client query and turns them into SQL parameters. ApplyLinq takes an item whose MasterData
' is already loaded and returns a new item holding only the rows that match other region, client
' or contact filters.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Silos.Client
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Client

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the client cache lists and the cache lists of related entities. Compared with
        ''' the delete routine, it leaves the ContactLog_ActionCount, JobEngineer and
        ''' JobEngineer_List caches and the IsRefreshMenuCount flag untouched.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Contact.CacheItemList.Clear()
            APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            APSV.DataLayer.Job.CacheItemList.Clear()
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
            APSV.DataLayer.Supplier.CacheItemList.Clear()
            APSV.DataLayer.Supplier_List.CacheItemList.Clear()
            APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Clears every list the save routine clears, plus ContactLog_ActionCount, JobEngineer and
        ''' JobEngineer_List. It also raises IsRefreshMenuCount.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Contact.CacheItemList.Clear()
            APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' The shared menu-count flag is raised right after the action-count cache is emptied,
            ' and only on the delete path.
            APSV.IsRefreshMenuCount = True
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            APSV.DataLayer.Job.CacheItemList.Clear()
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
            APSV.DataLayer.Supplier.CacheItemList.Clear()
            APSV.DataLayer.Supplier_List.CacheItemList.Clear()
            APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

    End Class

    ''' <summary>
    ''' Criteria and cache bookkeeping for one cached client query. DBSearchText goes only to SQL,
    ''' while the three integer criteria are also used by ApplyLinq to filter rows in memory.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property DBSearchText As String
        Public Property ClientID As Integer?

        Public Property MainRegionID As Integer?
        Public Property RelationshipContactUID As Integer?

        ''' <summary>
        ''' Builds a new list on each read with four input parameters, in a fixed order, whose names
        ''' match the properties. Nothing values are passed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim l_params As List(Of SqlParameter) = New List(Of SqlParameter)
                l_params.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                l_params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                l_params.Add(ParameterHelper.CreateParameter("MainRegionID", SqlDbType.Int, ParameterDirection.Input, MainRegionID))
                l_params.Add(ParameterHelper.CreateParameter("RelationshipContactUID", SqlDbType.Int, ParameterDirection.Input, RelationshipContactUID))
                Return l_params
            End Get
        End Property

        ''' <summary>
        ''' Holds the same four parameters as SQLParameters in a separate list, so it is never empty
        ''' and the test in ApplyLinq depends only on this.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l_params As List(Of SqlParameter) = New List(Of SqlParameter)
                l_params.AddRange(SQLParameters)
                Return l_params
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets all four criteria, with no checks; any of them may be Nothing.
        ''' </summary>
        Public Sub New(ByVal DBSearchText As String, ByVal ClientID As Integer?, ByVal MainRegionID As Integer?, ByVal RelationshipContactUID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.MainRegionID = MainRegionID
            Me.RelationshipContactUID = RelationshipContactUID
        End Sub

        ''' <summary>
        ''' Returns a new item whose MasterData holds only the rows of this item's MasterData that
        ''' pass the given filters. A filter left as Nothing matches every row. For example,
        ''' ClientID 5 with the other two Nothing keeps only rows whose CLIENTID column is 5. This
        ''' item and its MasterData are left unchanged.
        ''' </summary>
        Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal MainRegionID As Integer?, ByVal RelationshipContactUID As Integer?) As CacheItem
            ' The three filter values taken from this item are overwritten straight after, so only
            ' DBSearchText is carried over from this item's criteria.
            Dim l_previous As New CacheItem(Me.DBSearchText, Me.ClientID, Me.MainRegionID, Me.RelationshipContactUID)
            l_previous.ClientID = ClientID
            l_previous.MainRegionID = MainRegionID
            l_previous.RelationshipContactUID = RelationshipContactUID
            ' Copies the cache identity, expiry and procedure details, so the derived item reports
            ' the same cache entry as its source.
            l_previous.CacheItemID = Me.CacheItemID
            l_previous.CacheExpiryMins = Me.CacheExpiryMins
            l_previous.ExpiryDateTime = Me.ExpiryDateTime
            l_previous.ProcName = Me.ProcName
            l_previous.RootName = Me.RootName
            l_previous.RootDisplayName = Me.RootDisplayName
            l_previous.IsMaxRows = Me.IsMaxRows

            If Not (Me.LinqParameters Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then
                Dim q As IEnumerable(Of DataRow)
                Try
                    ' The query is deferred: this Try covers only building it. The rows are
                    ' actually read when q.Count() and CopyToDataTable run below, outside the Try.
                    q = From row In MasterData
                        Where (Not l_previous.ClientID.HasValue OrElse (l_previous.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = l_previous.ClientID)) _
                        AndAlso (Not l_previous.MainRegionID.HasValue OrElse (l_previous.MainRegionID.HasValue AndAlso row.Field(Of Integer?)(Fields.MAINREGIONID) = l_previous.MainRegionID)) _
                        AndAlso (Not l_previous.RelationshipContactUID.HasValue OrElse (l_previous.RelationshipContactUID.HasValue AndAlso row.Field(Of Integer?)(Fields.RELATIONSHIPCONTACTUID) = l_previous.RelationshipContactUID))
                        Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Client", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so a query with no matches takes
                ' the other branch. There, Clone gives a table with the same columns and no rows.
                If Not q Is Nothing AndAlso q.Count() > 0 Then
                    l_previous.MasterData = q.CopyToDataTable()
                Else
                    l_previous.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both the schema and every row, so the new item does not share a
                ' DataTable with this one.
                l_previous.MasterData = MasterData.Copy
            End If

            ' The caller gets a separate item, and this item's criteria stay as they were.
            Return l_previous

        End Function

    End Class

End Namespace
