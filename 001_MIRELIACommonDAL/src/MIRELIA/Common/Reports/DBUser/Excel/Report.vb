' Builds an A4-landscape users report made of one grid section. The constructor keeps the role,
' active, search and system-user filters and immediately loads the matching user list, throwing
' CacheItemException if the load reports failure. GenerateReport creates a CloudStreetReport over
' that data and stores it in _report, and DBUser_ListGrid then adds the columns to it, which only
' works once _report is set. DocumentFileName gives the fixed output name.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.DAL.Silos.DBUser_List
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports.DBUser.Excel
Public Class Report
    Implements IReport

    Public Sub New(UserRoleID As Integer?,
                   IsCompositeActive As Boolean,
                   DBSearchText As String,
                   IsNotSystem As Boolean)

        _userRoleID = UserRoleID
        _isCompositeActive = IsCompositeActive
        _dBSearchText = DBSearchText
        _isNotSystem = IsNotSystem

        ' Arguments are passed as search text, not-system flag, role, then active flag, an order
        ' that differs from the constructor's. Keep the positions aligned with Get's parameters if
        ' either side changes, since swapping the two Booleans would not be caught by type
        ' checking.
        _dBUser_ListCacheItem = APSV.DataLayer.DBUser_List.Get(_dBSearchText, _isNotSystem, _userRoleID, _isCompositeActive)
        ' A failed load stops construction, so GenerateReport only ever sees successful data.
        If Not _dBUser_ListCacheItem.Success Then
            Throw New CacheItemException(_dBUser_ListCacheItem)
        End If
    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' Rebuilt on each call from data fetched once in the constructor, so repeat calls do not
        ' refresh the user list.
        _report = New CloudStreetReport(PageTypes.A4_Landscape, _dBUser_ListCacheItem.Data)
        DBUser_ListGrid()
        Return _report
    End Function

    Private Sub DBUser_ListGrid()
        Dim s As New GridSection(_report.PageType, _dBUser_ListCacheItem.Data, AbstractBorderType.Grid)
        s.AddColumn(Fields.USERNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Username", , , 60)
        s.AddColumn(Fields.DISPLAYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Display Name", , , 130)
        s.AddColumn(Fields.USERINITIALS, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Initials", , , 60)
        s.AddColumn(Fields.USERROLENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "User Role", , , 200)
        ' Email is the only column given no trailing arguments, so it takes AddColumn's defaults
        ' for all of them.
        s.AddColumn(Fields.EMAILADDRESS, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Email Address")
        s.AddColumn(Fields.OFFICEPHONE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Office Phone", , , 100)
        s.AddColumn(Fields.ISTESTSYSTEMUSER, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Center, "Test System User?", , , 60)
        s.AddColumn(Fields.USERSTATUSNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Status", , , 150)

        _report.AddSection(s)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Set by GenerateReport and read by DBUser_ListGrid. It is Nothing until GenerateReport has
    ''' run.
    ''' </summary>
    Private _report As CloudStreetReport
    Private ReadOnly _userRoleID As Integer?
    Private ReadOnly _isCompositeActive As Boolean
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _isNotSystem As Boolean
    Private ReadOnly _dBUser_ListCacheItem As DBUser_List.CacheItem
    Public ReadOnly Property DocumentFileName As String = "Users Report" Implements IReport.DocumentFileName

#End Region

End Class
End Namespace
