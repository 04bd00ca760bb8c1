' Holds the inputs for a part search and narrows cached part rows to them. Fields names the table
' columns. CacheItem turns its properties into stored procedure parameters. ApplyLinq returns a
' new item whose MasterData holds only the cached rows that match the given order type, part and
' active flag. The cached item is left unchanged, so one loaded table can serve many differently
' filtered requests.
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Silos.Part_Search

  ''' <summary>
  ''' Column names of the loaded table. ApplyLinq reads ORDERTYPEID, PARTID and ISACTIVE through
  ''' these, so each must match a column that the stored procedure returns.
  ''' </summary>
  Public Module Fields

    'Place all fields from the datatable here

    Public MACHINEMODELID        As String = "MACHINEMODELID"
    Public ORDERTYPEID           As String = "ORDERTYPEID"
    Public PARTID                As String = "PARTID"
    Public SHORTPARTDETAILS      As String = "SHORTPARTDETAILS"
    Public SHORTPARTREMARKS      As String = "SHORTPARTREMARKS"
    Public PARTNAMEANDCODE       As String = "PARTNAMEANDCODE"
    Public ISACTIVE              As String = "ISACTIVE"
    Public PARTCODE              As String = "PARTCODE"
    Public PARTNAME              As String = "PARTNAME"

  End Module

#Region "CacheItem"

  Public Class CacheItem

    Inherits Framework.CacheItem

    Public Property DBSearchText   As String
    Public Property MachineModelID As Integer?
    Public Property OrderTypeID    As Integer?
    Public Property PartID         As Integer?
    Public Property IsActive       As Boolean

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per search property. DBSearchText
    ''' and MachineModelID reach the database only through here, because ApplyLinq does not filter
    ''' on them.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim list As New List(Of SqlClient.SqlParameter)
        list.Add(Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        list.Add(Helpers.ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.Input, MachineModelID))
        list.Add(Helpers.ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
        list.Add(Helpers.ParameterHelper.CreateParameter("PartID", SqlDbType.Int, ParameterDirection.Input, PartID))
        list.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

        Return list
      End Get

    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim list As New List(Of SqlClient.SqlParameter)
        list.AddRange(SQLParameters)
        Return list
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal DBSearchText   As String,
                   ByVal MachineModelID As Integer?,
                   ByVal OrderTypeID    As Integer?,
                   ByVal PartID         As Integer?,
                   ByVal IsActive       As Boolean)
      Me.DBSearchText   = DBSearchText
      Me.MachineModelID = MachineModelID
      Me.OrderTypeID    = OrderTypeID
      Me.PartID         = PartID
      Me.IsActive       = IsActive
    End Sub

    Public Function ApplyLinq(ByVal OrderTypeID As Integer?,
                              ByVal PartID      As Integer?,
                              ByVal IsActive    As Boolean) As CacheItem


      ' The new item starts with this item's search values. The three filters passed in then
      ' replace the copied ones, while DBSearchText and MachineModelID carry over unchanged.
      Dim newCacheItem = New CacheItem(DBSearchText, MachineModelID, Me.OrderTypeID, Me.PartID, Me.IsActive)
      With newCacheItem

        .OrderTypeID    = OrderTypeID
        .PartID         = PartID
        .IsActive       = IsActive

        ' Cache identity, expiry, procedure and row-limit details carry over, so the filtered
        ' result reports the same cache state as its source.
        .CacheItemID    = CacheItemID
        .CacheExpiryMins  = CacheExpiryMins
        .ExpiryDateTime   = ExpiryDateTime
        .ProcName       = ProcName
        .RootName       = RootName
        .RootDisplayName  = RootDisplayName
        .IsMaxRows        = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
          Dim filteredList As IEnumerable(Of DataRow)
          Try
            ' A Nothing filter matches every row. IsActive False keeps active and inactive rows
            ' alike, while True keeps only rows whose ISACTIVE is true. For example, OrderTypeID
            ' 3, PartID Nothing and IsActive True keeps the active rows of order type 3 for any
            ' part.
            filteredList = (From row In MasterData
                            Where (
                                  (.OrderTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ORDERTYPEID) = .OrderTypeID) AndAlso
                                  (.PartID      Is Nothing OrElse row.Field(Of Integer?)(Fields.PARTID) = .PartID) AndAlso
                                  (Not .IsActive OrElse (.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                                  )
                            Select row)
          Catch ex As Exception
            Throw New Exception("Linq filtering exception for Part_Search", ex)
          End Try
          ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
          ' an empty table with the same columns.
          If filteredList IsNot Nothing AndAlso filteredList.Count > 0 Then
            .MasterData = filteredList.CopyToDataTable
          Else
            .MasterData = MasterData.Clone
          End If
        Else
          .MasterData = MasterData.Copy
        End If
      End With
      Return newCacheItem

    End Function

  End Class

#End Region

End Namespace
