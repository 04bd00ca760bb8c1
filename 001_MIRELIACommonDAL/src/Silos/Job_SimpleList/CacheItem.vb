' Holds the job list filter values and turns them into stored-procedure parameters, while
' ApplyLinq narrows a cached table in memory. The same three properties feed SQLParameters when
' the database is queried and the LINQ filter afterwards. A cached result can therefore be
' re-filtered for a new client, machine or closed-state combination without another round trip.
' ApplyLinq leaves the cached item untouched and returns a new one.
Namespace Silos.Job_SimpleList
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property IsNotClosed As Boolean
    Public Property MachineID As Integer?

    ''' <summary>
    ''' Each read calls CreateParameter again and returns a new list, and the parameter names come
    ''' from NameOf, so renaming a property renames what the procedure receives.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter) From
        {
          Helpers.ParameterHelper.CreateParameter(NameOf(ClientID), SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
          Helpers.ParameterHelper.CreateParameter(NameOf(IsNotClosed), SqlDbType.Bit, ParameterDirection.Input, Me.IsNotClosed),
          Helpers.ParameterHelper.CreateParameter(NameOf(MachineID), SqlDbType.Int, ParameterDirection.Input, Me.MachineID)
        } '_END result...
        Return result
      End Get
    End Property

    ''' <summary>
    ''' A copy of SQLParameters; ApplyLinq filters only when this has entries, and here it always
    ''' holds three.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(ByVal ClientID As Integer?, ByVal IsNotClosed As Boolean, ByVal MachineID As Integer?)
      MyBase.New
      Me.ClientID = ClientID
      Me.IsNotClosed = IsNotClosed
      Me.MachineID = MachineID
    End Sub

    ''' <summary>
    ''' A null ClientID or MachineID, or IsNotClosed False, means no filter on that column; e.g.
    ''' ClientID 7, IsNotClosed True, MachineID Nothing keeps only rows with CLIENTID 7 and
    ''' ISNOTCLOSED true.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal ClientID As Integer?, ByVal IsNotClosed As Boolean, ByVal MachineID As Integer?) As CacheItem
      '-------------------------------------------------------------------------------------------'
      Dim result As New CacheItem(Me.ClientID, Me.IsNotClosed, Me.MachineID)
      '-------------------------------------------------------------------------------------------'
      result.ClientID = ClientID
      result.IsNotClosed = IsNotClosed
      result.MachineID = MachineID
      '-------------------------------------------------------------------------------------------'
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows
      '-------------------------------------------------------------------------------------------'
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim LinqResults As IEnumerable(Of DataRow)
        ' A row whose CLIENTID or MACHINEID is DBNull reads as Nothing, the nullable comparison
        ' gives Nothing, and Where treats that as false, so such rows drop out whenever that
        ' filter is set.
        Try
          '...apply the Linq results
          LinqResults = From row In Me.MasterData
                      Where
                        (result.ClientID Is Nothing OrElse (result.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID)) AndAlso
                        (Not result.IsNotClosed OrElse (result.IsNotClosed AndAlso row.Field(Of Boolean)(Fields.ISNOTCLOSED))) AndAlso
                        (result.MachineID Is Nothing OrElse (result.MachineID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MACHINEID) = result.MachineID))
                    Select row
          '-------------------------------------------------------------------------------------------'
        Catch ex As System.Exception
          Throw New System.Exception("Linq filtering exception for Job_SimpleList", ex)
        End Try

        '...assign the DataTable
        result.MasterData = If(LinqResults IsNot Nothing AndAlso LinqResults.Count > 0, LinqResults.CopyToDataTable(), Me.MasterData.Clone())
        '-------------------------------------------------------------------------------------------'
      Else
        '...assign the DataTable
        result.MasterData = Me.MasterData.Copy()
      End If
      ' The returned item owns its own table: the filtered rows, an empty clone of the columns
      ' when none matched (CopyToDataTable throws on an empty sequence), or a full copy.
      Return result
      '-------------------------------------------------------------------------------------------'
    End Function

  End Class

End Namespace
