' Builds the printable machine list report. The constructor loads the machine rows through the
' data layer and stops with an exception if that load fails; it also fixes the title and the
' document file name. GenerateReport then creates an A4 portrait report, adds the header and then
' one block of sections per machine row, all read from the same cached data.
Imports MIRELIA.Common.DAL
Namespace Global.MIRELIA.Common.Reports.Machine.Custom
Public Class Report : Implements CloudStreet.Reporting.Interfaces.IReport

    ' member variables
    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

    ' generation variables
    Private ReadOnly _reportTitle As String

    ''' <summary>
    ''' Filled once in the constructor and read again by MachineSection on every generation, so each
    ''' report built from one instance shows the same rows.
    ''' </summary>
    Private ReadOnly _machine_ListCacheItem As DAL.Framework.CacheItem

    ' properties
    Public ReadOnly Property DocumentFileName As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#Region " constructors /destructors "

    ''' <summary>
    ''' The client, order number and search text are passed to the data layer's Get together with
    ''' False. The file name becomes the title followed by the system date in brackets, in the form
    ''' "Machine List (ddd dd MMM yyyy)".
    ''' </summary>
    Public Sub New(ClientID As Integer?, OrderNo As String, DBSearchText As String)
        'get the data
        _machine_ListCacheItem = Helpers.APSV.DataLayer.Machine_List.Get(DBSearchText, ClientID, False, OrderNo)
        ' Throwing here means no instance ever exists without successfully loaded data.
        If Not _machine_ListCacheItem.Success Then Throw New Structures.CacheItemException(_machine_ListCacheItem)

        'make the display name for the report
        _reportTitle = "Machine List"

        'make the local document file name for the report
        _DocumentFileName = String.Format("{0} ({1:ddd dd MMM yyyy})", _reportTitle, Helpers.APSV.SysDate)
    End Sub

#End Region

#Region " report generation "

    ''' <summary>
    ''' Each call replaces _report with a new report, so calling it twice gives two separate reports
    ''' built from the same cached rows.
    ''' </summary>
    Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
        'start the report
        _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Portrait, Nothing)

        'do the report - order is important
        HeaderFooterSection()
        MachineSection()

        Return _report
    End Function

    Private Sub HeaderFooterSection()
        'add the header
        _report.AddHeaderSection(CustomCommon.MireLiaHeader(_reportTitle))
    End Sub

    Private Sub MachineSection()
        ' Each row produces a heading, a two-column detail section and a specification section. An
        ' empty table leaves only the header.
        For Each d As DataRow In _machine_ListCacheItem.Data.Rows

            ' The machine's full name is the heading for its block, and DoNotMarkForIndex keeps it
            ' out of the index.
            _report.AddTextSection(d.Field(Of String)(DAL.Silos.Machine_List.Fields.MACHINEFULLNAME) _
                                   , Foreground:=CloudStreet.Reporting.REPORTSV.ReportForeColour _
                                   , Background:=CloudStreet.Reporting.REPORTSV.ReportBackColour, DoNotMarkForIndex:=True)

            ' The section is bound to row d, so each AddItem below reads its value from that row
            ' by field name.
            Dim lsData As New CloudStreet.Reporting.Sections.ListSection(_report.PageType, Nothing, d, recordHeight:=20, fontSizeH:=8)
            With lsData.NewColumn(120, 190, 0, 30, Nothing, Nothing, Nothing)
                .AddItem("Client:", DAL.Silos.Machine_List.Fields.CLIENTNAME, MergeColumns:=1)
                .AddItem("Machine Model:", DAL.Silos.Machine_List.Fields.MACHINEMODELNAME, MergeColumns:=1)
                .AddItem("Serial No:", DAL.Silos.Machine_List.Fields.SERIALNO, MergeColumns:=1)
                .AddItem("Control System:", DAL.Silos.Machine_List.Fields.MACHINECONTROLSYSTEMNAME, MergeColumns:=1)
                .AddItem("Customer Order No:", DAL.Silos.Machine_List.Fields.CUSTOMERORDERNO, MergeColumns:=1)
                .AddItem("Sale Type:", DAL.Silos.Machine_List.Fields.SALETYPENAME, MergeColumns:=1)
                .AddItem("Supplier:", DAL.Silos.Machine_List.Fields.SUPPLIERNAME, MergeColumns:=1)
            End With
            With lsData.NewColumn(120, Nothing, 0, 30, Nothing, Nothing, Nothing)
                ' Dates use the same "ddd dd MMM yyyy" pattern as the document file name.
                .AddItem("Warranty Start Date:", DAL.Silos.Machine_List.Fields.WARRANTYSTARTDATE, Nothing, Nothing, "{0:ddd dd MMM yyyy}", MergeColumns:=1)
                .AddItem("Warranty End Date:", DAL.Silos.Machine_List.Fields.WARRANTYENDDATE, Nothing, Nothing, "{0:ddd dd MMM yyyy}", MergeColumns:=1)
                .AddItem("Installation Date:", DAL.Silos.Machine_List.Fields.INSTALLATIONDATE, Nothing, Nothing, "{0:ddd dd MMM yyyy}", MergeColumns:=1)
                .AddItem("Installation Pack:", DAL.Silos.Machine_List.Fields.INSTALLATIONPACK, MergeColumns:=1)
                .AddItem("Inst. Pack Date Sent:", DAL.Silos.Machine_List.Fields.INSTALLATIONPACKSENTDATE, Nothing, Nothing, "{0:ddd dd MMM yyyy}", MergeColumns:=1)
            End With
            ' A thin spacer follows the detail section. The specification details then get their
            ' own single-column section, added with the default spacer.
            _report.AddSection(lsData, CloudStreet.Reporting.Constants.SpacerType.Thin)

            Dim lsData2 As New CloudStreet.Reporting.Sections.ListSection(_report.PageType, Nothing, d, recordHeight:=20, fontSizeH:=8)
            With lsData2.NewColumn(120, Nothing, 0, 30, Nothing, Nothing, Nothing)
                .AddItem("Specification Details:", DAL.Silos.Machine_List.Fields.SPECIFICATIONDETAILS, MergeColumns:=1)
            End With
            _report.AddSection(lsData2)

        Next
    End Sub

#End Region

End Class
End Namespace
