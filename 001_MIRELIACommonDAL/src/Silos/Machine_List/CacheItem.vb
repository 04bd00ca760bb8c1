' Holds the four criteria of a machine list request along with its cached DataTable, and builds
' stored-procedure parameters from those criteria. ApplyLinq makes a separate item carrying the
' request's client and flag, filters the rows for it, and leaves the cached table untouched.
Namespace Silos.Machine_List

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property DBSearchText As String
        Public Property ClientID As Integer?
        Public Property IsConfirmedOrder As Boolean
        Public Property OrderNo As String

        ''' <summary>
        ''' Each read builds new parameter objects in a fixed order. API.Get relies on this when it
        ''' attaches a set to a new command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParms As New List(Of SqlClient.SqlParameter)

                sqlParms.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                sqlParms.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                sqlParms.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsConfirmedOrder", SqlDbType.Bit, ParameterDirection.Input, IsConfirmedOrder))
                sqlParms.Add(DAL.Helpers.ParameterHelper.CreateParameter("OrderNo", SqlDbType.VarChar, ParameterDirection.Input, OrderNo))
                '
                Return sqlParms
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParms As New List(Of SqlClient.SqlParameter)
                sqlParms.AddRange(SQLParameters)
                Return sqlParms
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(DBSearchText As String, ClientID As Integer?, IsConfirmedOrder As Boolean, OrderNo As String)
            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.IsConfirmedOrder = IsConfirmedOrder
            Me.OrderNo = OrderNo
        End Sub

        Public Function ApplyLinq(ClientID As Integer?, IsConfirmedOrder As Boolean) As Machine_List.CacheItem

            ' Starts from this entry's criteria, then applies the request's client and flag. It
            ' also copies the cache ID, expiry and truncation flag, so the caller sees which cache
            ' entry served it.
            Dim item As New CacheItem(DBSearchText, Me.ClientID, Me.IsConfirmedOrder, OrderNo)
            item.ClientID = ClientID
            item.IsConfirmedOrder = IsConfirmedOrder
            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows
            '
            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                '
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' No client means no client filter; otherwise CLIENTID must equal the
                    ' requested value. A False flag keeps all rows; True keeps only rows whose
                    ' ISCONFIRMEDORDER is true. The query is deferred, so row reads run at
                    ' rows.Count below, outside this Try.
                    rows = (From row In MasterData.AsEnumerable
                            Where (If(item.ClientID.HasValue, If(item.ClientID.HasValue, row.Field(Of Integer?)(Fields.CLIENTID) = item.ClientID, False), True) AndAlso
                                  If(item.IsConfirmedOrder, If(item.IsConfirmedOrder, row.Field(Of Boolean)(Fields.ISCONFIRMEDORDER), Nothing) = True, True))
                            Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Machine_List", ex)
                End Try

                ' An empty result gets a column-only clone, because CopyToDataTable throws on an
                ' empty sequence. Note that rows.Count and CopyToDataTable each run the query
                ' again.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    '
                    item.MasterData = rows.CopyToDataTable
                    '
                Else
                    '
                    item.MasterData = MasterData.Clone
                    '
                End If

            Else
                '
                item.MasterData = MasterData.Copy
                '
            End If
            '
            Return item
            '
        End Function

    End Class

End Namespace
