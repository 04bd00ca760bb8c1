' Builds an A4-landscape client list report made of a single grid section. The constructor stores
' the filter values and fetches the matching client list at once, throwing CacheItemException if
' the fetch reports failure, so a Report object only exists once its data is in hand.
' GenerateReport then wraps that data in a new CloudStreetReport kept in _report, and
' Client_ListGrid adds the column layout to it. The grid step reads _report, so it must run after
' GenerateReport has set it. DocumentFileName supplies a fixed name for the produced document.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.DAL.Silos.Client_List
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports.ClientList.Excel
Public Class Report
    Implements IReport

    Public Sub New(RelationshipContactUID As Integer?,
                   MainRegionID As Integer?,
                   DBSearchText As String)

        _relationshipContactUID = RelationshipContactUID
        _mainRegionID = MainRegionID
        _dBSearchText = DBSearchText

        ' Arguments go in the order search text, region, contact, which differs from the
        ' constructor's parameter order. A Nothing region or contact is passed through unchanged.
        _client_ListCacheItem = APSV.DataLayer.Client_List.Get(_dBSearchText, _mainRegionID, _relationshipContactUID)
        ' Failure stops construction here, so GenerateReport never works with an unsuccessful
        ' cache item.
        If Not _client_ListCacheItem.Success Then
            Throw New CacheItemException(_client_ListCacheItem)
        End If
    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' Each call builds a fresh report over the data fetched once in the constructor and
        ' replaces _report. Calling it twice gives two separate report objects with the same rows,
        ' not a refreshed list.
        _report = New CloudStreetReport(PageTypes.A4_Landscape, _client_ListCacheItem.Data)
        Client_ListGrid()
        Return _report
    End Function

    Private Sub Client_ListGrid()
        ' The grid takes its page type from the report just created and is bound to the same data
        ' rows as the report.
        Dim s As New GridSection(_report.PageType, _client_ListCacheItem.Data, AbstractBorderType.Grid)
        s.AddColumn(Fields.CLIENTNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Client", , , 120)
        s.AddColumn(Fields.RELATIONSHIPCONTACTUSERDISPLAYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Relationship Contact", , , 150)
        s.AddColumn(Fields.MAINREGIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Region", , , 90)
        s.AddColumn(Fields.CLIENTREFERENCENUMBER, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Client Reference Number", , , 120)
        s.AddColumn(Fields.NATUREOFBUSINESS, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Nature Of Business", , , 120)
        ' This is the only numeric column. The {0:n0} format shows whole numbers with group
        ' separators and no decimals, so 12345 prints as 12,345 under a culture that groups with
        ' commas.
        s.AddColumn(Fields.NUMBEROFEMPLOYEES, ColumnType.NumberInteger, ColumnSummaryType.None, AlignmentH.Right, "Number Of Employees", , , 70, , , "{0:n0}")
        s.AddColumn(Fields.APPLICATIONCODE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Application Code", , , 90)
        s.AddColumn(Fields.BUSINESSCODE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Business Code", , , 90)
        s.AddColumn(Fields.MATERIALCODE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Material Code", , , 90)
        s.AddColumn(Fields.ISREPEATCUSTOMER, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Center, "Is Repeat Customer", , , 60)
        s.AddColumn(Fields.CLIENTNOTES, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Client Notes", , , 150)
        s.AddColumn(Fields.VATNUMBER, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "VAT Number", , , 90)

        _report.AddSection(s)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' GenerateReport sets this and Client_ListGrid reads it. It stays Nothing until the first
    ''' GenerateReport call.
    ''' </summary>
    Private _report As CloudStreetReport
    Private ReadOnly _relationshipContactUID As Integer?
    Private ReadOnly _mainRegionID As Integer?
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _client_ListCacheItem As Client_List.CacheItem
    Public ReadOnly Property DocumentFileName As String = "Client List Report" Implements IReport.DocumentFileName

#End Region

End Class
End Namespace
