' Builds a machine list report as a single grid. The constructor fetches the machine list once,
' filtered by search text, client, confirmed-order flag and order number. If that fetch fails it
' throws, so a Report instance only exists when its data is usable. GenerateReport then creates an
' A4 landscape report over that data and calls Machine_ListGrid to add the grid of twelve columns.
' Calling GenerateReport again builds a new report from the same fetched data and does not fetch
' it again.
Option Explicit On
Option Strict On
Option Infer On

Imports MIRELIA.Common.DAL
Imports CloudStreet
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants

Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Extensions.ListExtensions
Imports MIRELIA.Common.Helpers.APSV.DataLayer
Imports MIRELIA.Common.Reports.MachineExport.Excel.Template
Imports MIRELIA.Common.Structures

Imports System.Collections.Generic

Namespace Global.MIRELIA.Common.Reports.MachineExport.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it. Machine_ListGrid reads it for the page
        ''' type and to add its section, so it must run only after that assignment.
        ''' </summary>
        Private _report As Rendering.CloudStreetReport
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _orderNo As String
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _isConfirmedOrder As Boolean
        ''' <summary>
        ''' Set once in the constructor and known to be successful afterwards. Both the report and
        ''' its grid section are built from its Data.
        ''' </summary>
        Private ReadOnly _machine_ListCacheItem As CacheItem

        ''' <summary>
        ''' Fixed name returned through the interface whatever filters were supplied.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Machine List Report" Implements Reporting.Interfaces.IReport.DocumentFileName


        Public Sub New(ClientID As Integer?,
                       OrderNo As String,
                       DBSearchText As String,
                       IsConfirmedOrder As Boolean)

            _clientID = ClientID
            _orderNo = OrderNo
            _dBSearchText = DBSearchText
            _isConfirmedOrder = IsConfirmedOrder


            ' The arguments go in a different order from the constructor's parameters: search
            ' text, client ID, confirmed flag, then order number.
            _machine_ListCacheItem = Helpers.APSV.DataLayer.Machine_List.Get(_dBSearchText, _clientID, _isConfirmedOrder, _orderNo)

            ' Throwing here means a failed fetch never reaches GenerateReport. The failed cache
            ' item is passed along inside the exception.
            If Not _machine_ListCacheItem.Success Then
                Throw New CacheItemException(_machine_ListCacheItem, False, False)
            End If

        End Sub

        Public Function GenerateReport() As Rendering.CloudStreetReport Implements Reporting.Interfaces.IReport.GenerateReport

            ' The page is A4 landscape. The grid's column widths add up to
            ' 120+90+120+120+90+120+120+90+90+90+120+500 = 1670, with specification details alone
            ' taking 500.
            _report = New Rendering.CloudStreetReport(PageTypes.A4_Landscape, _machine_ListCacheItem.Data)


            ' Must follow the assignment above, because the grid method reads _report.
            Machine_ListGrid()

            Return _report

        End Function

        Private Sub Machine_ListGrid()

            ' The grid uses the report's own page type and the same Data, so its rows come from
            ' the rows fetched in the constructor.
            Dim gridSection As Sections.GridSection = New Sections.GridSection(_report.PageType, _machine_ListCacheItem.Data, AbstractBorderType.Grid, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
            ' Every column is text with no summary. Non-date columns are left-aligned and the
            ' three date columns are right-aligned.
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.MACHINEMODELNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Machine Model", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.SERIALNO, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Serial No", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.MACHINECONTROLSYSTEMNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Machine Control System", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.ORDERNO, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Order No", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.SALETYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Sale Type", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.SUPPLIERNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Supplier", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            ' The composite format "{0:dd MMM yyyy}" renders each date as a two-digit day, an
            ' abbreviated month name and a four-digit year. The same format is used for the
            ' warranty end and installation dates below.
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.WARRANTYSTARTDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Right, "Warranty Start Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.WARRANTYENDDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Right, "Warranty End Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.INSTALLATIONDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Right, "Installation Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.INSTALLATIONPACK, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Installation Pack", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            ' The widest column by far, at 500 against 90 or 120 for every other column.
            gridSection.AddColumn(DAL.Silos.Machine_List.Fields.SPECIFICATIONDETAILS, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Specification Details", "", Nothing, 500, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
            ' The section is added only after all twelve columns are defined on it.
            _report.AddSection(gridSection, SpacerType.Normal)
        End Sub

    End Class

End Namespace
