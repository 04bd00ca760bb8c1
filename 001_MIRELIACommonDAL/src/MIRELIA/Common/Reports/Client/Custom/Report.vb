' Builds a client list report. The constructor loads clients matching the search text,
' relationship contact and main region, and GenerateReport lays them out on an A4 portrait page.
' GenerateReport must run before the section helpers, because it creates the report object that
' HeaderFooterSection and ClientSection write into; while that field is Nothing, they would throw.
' Each client row becomes a name heading, a two-column details block and a separate notes block.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports.Client.Custom
    
    Public Class Report : Implements IReport

        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _clientCacheItem As DAL.Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        ''' <summary>
        ''' A failed client load throws here, so any constructed instance holds successfully loaded
        ''' data. The file name adds the system date as day name, day, month abbreviation and year
        ''' in parentheses.
        ''' </summary>
        Public Sub New(RelationshipContactUID As Integer?, MainRegionID As Integer?, DBsearchText As String)
            _clientCacheItem = APSV.DataLayer.Client.Get(DBsearchText, RelationshipContactUID:=RelationshipContactUID, MainRegionID:=MainRegionID)
            If Not _clientCacheItem.Success Then Throw New CacheItemException(_clientCacheItem)
            _reportTitle = "Client List"
            DocumentFileName = $"Client List ({APSV.SysDate:ddd dd MMM yyyy})"
        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' A new report object is created on each call, so calling GenerateReport twice gives
            ' two separate reports over the same cached client data.
            _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Portrait, _clientCacheItem.Data)
            HeaderFooterSection()
            ClientSection()
            Return _report
        End Function

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(MireLiaHeader(_reportTitle))
        End Sub

        Private Sub ClientSection()

            Dim ls As ListSection
            Dim col1 As ListSectionColumn
            Dim col2 As ListSectionColumn
            Dim ls2 As ListSection
            Dim col As ListSectionColumn

            ' Sections are added in row order, so the report lists clients in the order the client
            ' query returned them.
            For Each dr As DataRow In _clientCacheItem.Data.Rows

                _report.AddTextSection(dr.Field(Of String)(DAL.Silos.Client.Fields.CLIENTNAME),,, 1, True,,,
                    CloudStreet.Reporting.REPORTSV.ReportForeColour, CloudStreet.Reporting.REPORTSV.ReportBackColour)

                ' Each ListSection is built with the current row, and the AddItem calls pass field
                ' names of that row, so each block shows that client's values.
                ls = New ListSection(_report.PageType,, dr,, False, False, 8, 1, 1)
                col1 = ls.NewColumn(140, 190,,30)
                col2 = ls.NewColumn(90)
                col1.AddItem("Customer Reference:", DAL.Silos.Client.Fields.CLIENTREFERENCENUMBER)
                col1.AddItem("Nature of Business:", DAL.Silos.Client.Fields.NATUREOFBUSINESS)
                col1.AddItem("Number of Employees:", DAL.Silos.Client.Fields.NUMBEROFEMPLOYEES)
                col1.AddItem("Application Code:", DAL.Silos.Client.Fields.APPLICATIONCODE)
                col1.AddItem("Business Code:", DAL.Silos.Client.Fields.BUSINESSCODE)
                col1.AddItem("Material Code:", DAL.Silos.Client.Fields.MATERIALCODE)
                col1.AddItem("Repeat Customer?:", DAL.Silos.Client.Fields.ISREPEATCUSTOMERTEXT)
                col1.AddItem("VAT Number:", DAL.Silos.Client.Fields.VATNUMBER)
                col2.AddItem("Main Address:", DAL.Silos.Client.Fields.MAINFULLADDRESSANDREGION,,,,, 6)
                _report.AddSection(ls, 1)

                ' Notes get their own single-column section after the details block rather than a
                ' column beside the address.
                ls2 = New ListSection(_report.PageType,, dr,, False, False, 8, 1, 1)
                col = ls2.NewColumn(140)
                col.AddItem("Notes:", DAL.Silos.Client.Fields.CLIENTNOTES)
                _report.AddSection(ls2, 4)

            Next

        End Sub

    End Class

End Namespace
