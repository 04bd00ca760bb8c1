' Keeps cached contact query results in step with saved data and lets one cached result set be
' narrowed in memory. CacheExpiry empties the cache lists of many data-layer classes after a save
' or a delete, so later reads do not return the rows cached before the change. CacheItem carries
' the four filter values of a contact query and turns them into SQL parameters. Through ApplyLinq
' it derives a new item whose rows are filtered from this item's MasterData with those same
' values.
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers
Namespace Silos.Contact
#Region "Contact cache"
Public Class CacheExpiry
    ''' <summary>
    ''' Clears each listed cache, because a saved contact can change what the client, job, issue,
    ''' machine, sales order, supplier and timesheet lists show.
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

    ''' <summary>
    ''' Clears the same caches as ExpireSaveRelatedCache plus the ContactLog_ActionCount cache, and
    ''' also sets the IsRefreshMenuCount flag on APSV.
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
        ' Set straight after the action count cache is emptied, so the flag and the cleared counts
        ' change together.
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
''' A cache entry for a contact query, identified by its four filter values; MasterData, expiry and
''' procedure details come from the base class.
''' </summary>
Public Class CacheItem
    Inherits MIRELIA.Common.DAL.Framework.CacheItem
    Public Property [ClientID] As Integer?
    Public Property [ContactID] As Integer?
    ''' <summary>
    ''' Unlike the three IDs this is not nullable. In ApplyLinq, False lets both active and inactive
    ''' rows through, and True keeps only active rows.
    ''' </summary>
    Public Property [IsActive] As Boolean
    Public Property [SupplierID] As Integer?

    ''' <summary>
    ''' Builds a new list on each read with one input parameter per filter property, in the order
    ''' ClientID, ContactID, IsActive, SupplierID. A Nothing ID is passed to CreateParameter as it
    ''' is.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get

            Dim _sqlParameters As New List(Of SqlParameter)
            Dim ClientIDParameter As SqlParameter = Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID)
            _sqlParameters.Add(ClientIDParameter)
            Dim ContactIDParameter As SqlParameter = Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, Me.ContactID)
            _sqlParameters.Add(ContactIDParameter)
            Dim IsActiveParameter As SqlParameter = Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive)
            _sqlParameters.Add(IsActiveParameter)
            Dim SupplierIDParameter As SqlParameter = Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID)
            _sqlParameters.Add(SupplierIDParameter)

            Return _sqlParameters

        End Get
    End Property

    ''' <summary>
    ''' Returns the SQL parameters in a separate list. ApplyLinq checks its count to choose between
    ''' filtering rows and copying the whole table.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get

            Dim _linqParameters As New List(Of SqlParameter)
            _linqParameters.AddRange(SQLParameters)

            Return _linqParameters

        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal ClientID As Integer?, ByVal ContactID As Integer?, ByVal IsActive As Boolean, ByVal SupplierID As Integer?)
        Me.ClientID = ClientID
        Me.ContactID = ContactID
        Me.IsActive = IsActive
        Me.SupplierID = SupplierID

    End Sub

    ''' <summary>
    ''' Returns a new item that holds the given filter values and the rows of this item's MasterData
    ''' that match them. It keeps this item's cache ID, expiry, procedure and root names and
    ''' IsMaxRows, so a broader cached result can serve a narrower request. For example, with
    ''' ClientID 5, ContactID Nothing, IsActive True and SupplierID Nothing, only rows whose
    ''' ClientID is 5 and whose IsActive is true are kept.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal ContactID As Integer?, ByVal IsActive As Boolean, ByVal SupplierID As Integer?) As CacheItem

        ' Starts from this item's values, which the next four lines replace with the arguments.
        Dim _cacheItemReturn As New CacheItem(Me.ClientID, Me.ContactID, Me.IsActive, Me.SupplierID)

        _cacheItemReturn.ClientID = ClientID
        _cacheItemReturn.ContactID = ContactID
        _cacheItemReturn.IsActive = IsActive
        _cacheItemReturn.SupplierID = SupplierID

        ' These base-class values are copied so that the derived item reports the same cache
        ' identity and expiry as its source.
        _cacheItemReturn.CacheItemID = Me.CacheItemID
        _cacheItemReturn.CacheExpiryMins = Me.CacheExpiryMins
        _cacheItemReturn.ExpiryDateTime = Me.ExpiryDateTime
        _cacheItemReturn.ProcName = Me.ProcName
        _cacheItemReturn.RootName = Me.RootName
        _cacheItemReturn.RootDisplayName = Me.RootDisplayName
        _cacheItemReturn.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim dataView As IEnumerable(Of DataRow)
            Try
                ' Each condition is skipped when its filter value is Nothing, or False for
                ' IsActive. A row whose ID column is null never matches a given ID, because
                ' comparing a null Integer? yields Nothing, which Where treats as no match. The
                ' query is lazy and runs when Count and CopyToDataTable enumerate it.
                dataView = From row In Me.MasterData
                           Where (_cacheItemReturn.ClientID Is Nothing OrElse (_cacheItemReturn.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = _cacheItemReturn.ClientID)) AndAlso (_cacheItemReturn.ContactID Is Nothing OrElse (_cacheItemReturn.ContactID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONTACTID) = _cacheItemReturn.ContactID)) AndAlso (Not _cacheItemReturn.IsActive OrElse (_cacheItemReturn.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso (_cacheItemReturn.SupplierID Is Nothing OrElse (_cacheItemReturn.SupplierID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = _cacheItemReturn.SupplierID))
                           Select row

            Catch ex As System.Exception
                Throw New Exception("Linq filtering exception for Contact", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence. When nothing matches, the result gets
            ' Clone instead, which has the same columns and no rows.
            If dataView IsNot Nothing AndAlso dataView.Count > 0 Then
                _cacheItemReturn.MasterData = dataView.CopyToDataTable
            Else

                _cacheItemReturn.MasterData = Me.MasterData.Clone
            End If
            Return _cacheItemReturn

        Else
            ' Copy gives the new item its own duplicate of the schema and every row, so changes to
            ' the returned table leave this item's MasterData untouched.
            _cacheItemReturn.MasterData = Me.MasterData.Copy

            Return _cacheItemReturn
        End If

    End Function

End Class
#End Region
End Namespace
