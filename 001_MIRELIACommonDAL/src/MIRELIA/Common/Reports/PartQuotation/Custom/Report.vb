' Builds the part quotation document for one sales order as an A4 portrait CloudStreet report. The
' constructor loads the sales order, its lines and the config row into cache items, and throws
' CacheItemException if a load fails or if the order or config does not hold a single row. It also
' reads the service-exchange flag and builds the document file name. GenerateReport creates the
' report and calls the section builders in a fixed order, each appending to the shared _report
' field. The flag changes labels and chooses which config text is printed.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Sections
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports.PartQuotation.Custom
    Public Class Report
        Implements Interfaces.IReport

#Region "Private Member Variables"

        ''' <summary>
        ''' Set only in GenerateReport; every private section method appends to it, so they can run
        ''' only after GenerateReport has created it.
        ''' </summary>
        Private _report As Rendering.CloudStreetReport
        Private ReadOnly _userName As String
        ''' <summary>
        ''' Read once from the order row; it hides the responsibility text, widens and relabels the
        ''' delivery cost column, and swaps the config quote text.
        ''' </summary>
        Private ReadOnly _isServiceExchange As Boolean

        'Cache Item
        Private ReadOnly _salesOrderCacheItem As CacheItem
        Private ReadOnly _salesOrderLine_ListCacheItem As CacheItem
        Private ReadOnly _configCacheItem As CacheItem

#End Region

        ''' <summary>
        ''' Assigned only in the constructor; it starts as Nothing, which &amp;= treats as an empty
        ''' string, so the result is just the formatted name.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName

        Public Sub New(salesOrderID As Integer, userName As String)
            _userName = userName

            'Getting customer info
            _salesOrderCacheItem = Helpers.APSV.DataLayer.SalesOrder.Get(salesOrderID)
            ' Success is checked before the row count, so a failed load never reaches the
            ' IsSingleRow test.
            If Not _salesOrderCacheItem.Success Then Throw New CacheItemException(_salesOrderCacheItem)
            If Not _salesOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_salesOrderCacheItem, True)

            'Sales order line information.
            _salesOrderLine_ListCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_List.Get(, , salesOrderID)
            ' Lines are checked only for Success, so an order with no lines is accepted; later
            ' reads of the first line go through SafeRows and ?. to tolerate that.
            If Not _salesOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ListCacheItem)

            'Config 
            _configCacheItem = Helpers.APSV.DataLayer.Config.Get()
            If Not _configCacheItem.Success Then Throw New CacheItemException(_configCacheItem)
            If Not _configCacheItem.IsSingleRow Then Throw New CacheItemException(_configCacheItem, True)

            ' Rows(0) exists because the single-row check above passed; Field(Of Boolean) throws
            ' if the column holds DBNull.
            _isServiceExchange = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISSERVICEEXCHANGE)

            ' The two-argument If uses ORDERNO from the first line and falls back to SERIALNUMBER
            ' when it is Nothing: ORDERNO "A1" gives "PartQuotation_A1", Nothing with serial "S9"
            ' gives "PartQuotation_S9", and no lines give "PartQuotation_". No extension is added.
            DocumentFileName &= String.Format("PartQuotation_{0}",
                If(Helpers.GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(DAL.Silos.SalesOrderLine_List.Fields.ORDERNO),
                   Helpers.GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(DAL.Silos.SalesOrderLine_List.Fields.SERIALNUMBER)))
        End Sub

#Region "Implementation of Interfaces.IReport"

        Public Overloads Function GenerateReport() As Rendering.CloudStreetReport Implements Interfaces.IReport.GenerateReport
            ' A new report on each call keeps repeated calls from piling sections onto an earlier
            ' report.
            _report = New Rendering.CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Portrait)

            ' The call order here is the top-to-bottom order of sections on the page.
            HeaderFooterSection()
            TitleTextSection()
            SalesOrder_ClientSection()
            SalesOrder_ContactSection()
            SalesOrderLine_QuotationSection()
            SalesOrderLineGrid()
            SalesOrder_DeliveryTotalSection()
            ' Service-exchange quotes skip the responsibility text; Config_QuoteSection still runs
            ' and prints the exchange text instead.
            If Not _isServiceExchange Then QuoteResponsibiltyText()
            Config_QuoteSection()
            SignatureTextSection()
            CompanyFooterTextSection()

            Return _report
        End Function

#End Region

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(
                CustomCommon.ReportHeader("Quote"))
        End Sub

        Private Sub TitleTextSection()
            _report.AddTextSection(
                "FACSIMILE / E-MAIL TRANSMITTAL SHEET",
                AlignmentH:=CloudStreet.Reporting.Constants.AlignmentH.Center, Foreground:=Drawing.Color.DarkBlue)
        End Sub

        Private Sub SalesOrder_ClientSection()
            ' Bound to the single order row, so each item below prints that row's field beside its
            ' label.
            Dim section As New ListSection(_report.PageType, _salesOrderCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim firstColumn As ListSectionColumn = section.NewColumn(120, 200, paddingL:=30)
            ' With no second width given, this column's width is left to the section.
            Dim secondColumn As ListSectionColumn = section.NewColumn(120, paddingL:=30)
            firstColumn.AddItem("TO:", DAL.Silos.SalesOrder.Fields.CLIENTCONTACTNAME)
            firstColumn.AddItem("COMPANY:", DAL.Silos.SalesOrder.Fields.CLIENTNAME)
            secondColumn.AddItem("FROM:", DAL.Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME)
            ' Prints a two-digit day, abbreviated month name and four-digit year.
            secondColumn.AddItem("DATE:", DAL.Silos.SalesOrder.Fields.ORDERDATETIME, ItemFormat:="{0:dd MMM yyyy}")

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub SalesOrder_ContactSection()
            Dim section As New ListSection(_report.PageType, _salesOrderCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim firstColumn As ListSectionColumn = section.NewColumn(120, 200, paddingL:=30)
            Dim secondColumn As ListSectionColumn = section.NewColumn(250, paddingL:=30)
            firstColumn.AddItem("FAX NUMBER:", DAL.Silos.SalesOrder.Fields.FAXNO)
            ' Static text rather than a field; the page count is not calculated.
            secondColumn.AddItem("TOTAL NO. OF PAGES INCLUDING COVER:", staticText:="1")

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub SalesOrderLine_QuotationSection()
            ' Three formatted strings are joined with no space between model and serial, so model
            ' "X200" and serial "S9" give "...for your X200[S9]"; with no line rows both come out
            ' empty.
            _report.AddTextSection(
                String.Format("Hi {0},{1}{2}",
                    _salesOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder.Fields.FIRSTNAME),
                    vbNewLine, vbNewLine) +
                String.Format("Please find detailed below parts quotation as requested for your {0}",
                    Helpers.GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(DAL.Silos.SalesOrderLine_List.Fields.MACHINEMODELNAME)) +
                String.Format("[{0}]",
                    Helpers.GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(DAL.Silos.SalesOrderLine_List.Fields.SERIALNUMBER))
            )
        End Sub

        Private Sub SalesOrderLineGrid()
            ' One grid row per order line; the widths set below add up to 285 + 100 + 80 + 40 +
            ' 115 = 620.
            Dim grid As New GridSection(_report.PageType, _salesOrderLine_ListCacheItem.Data, CloudStreet.Reporting.Constants.BorderType.Solid, True, 8, False)
            grid.AddColumn(
                DAL.Silos.SalesOrderLine_List.Fields.PARTFULLNAME,
                CloudStreet.Reporting.Constants.ColumnType.Text, , , "", "", , 285)
            grid.AddColumn(
                DAL.Silos.SalesOrderLine_List.Fields.PARTCODE,
                CloudStreet.Reporting.Constants.ColumnType.Text, , , "", "", , 100)
            grid.AddColumn(
                DAL.Silos.SalesOrderLine_List.Fields.CUSTOMERUNITPRICE,
                CloudStreet.Reporting.Constants.ColumnType.Text, , , "", "", , 80, ItemFormat:="{0:###,0.00}")
            ' Fixed "each" column placed after the unit price.
            grid.AddStaticTextColumn(40, "each")
            grid.AddColumn(
                DAL.Silos.SalesOrderLine_List.Fields.DELIVERYOPTIONNAME,
                CloudStreet.Reporting.Constants.ColumnType.Text, , , "", "", , 115)

            _report.AddSection(grid, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub SalesOrder_DeliveryTotalSection()
            Dim section As New ListSection(_report.PageType, _salesOrderCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim column As ListSectionColumn = section.NewColumn(If(_isServiceExchange, 140, 100), paddingL:=30)
            ' The c2 format uses the current culture's currency with two decimals;
            ' showIfZero:=False hides the line when the delivery total is zero.
            column.AddItem(If(_isServiceExchange, "Delivery/Collection cost:", "Carriage cost:"), DAL.Silos.SalesOrder.Fields.DELIVERYTOTAL, ItemFormat:="{0:c2}", bold:=True, showIfZero:=False)

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub QuoteResponsibiltyText()
            ' Bound to the config row, which the constructor confirmed is a single row.
            Dim section As New ListSection(_report.PageType, _configCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim column As ListSectionColumn = section.NewColumn(paddingL:=30)
            ' Label is empty, so only the configured responsibility text appears.
            column.AddItem(
                "", DAL.Silos.Config.Fields.QUOTERESPONSIBILITYTEXT, Nothing, Nothing, Nothing, Nothing, 1,
                CloudStreet.Reporting.Constants.AlignmentH.Left, CloudStreet.Reporting.Constants.AlignmentH.Left,
                False, False, False, True)

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub Config_QuoteSection()
            Dim section As New ListSection(_report.PageType, _configCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim column As ListSectionColumn = section.NewColumn(paddingL:=30)
            ' Service-exchange orders print the exchange text; all others print the price details
            ' text.
            If _isServiceExchange Then
                column.AddItem(
                    "", DAL.Silos.Config.Fields.QUOTESERVICEEXCHANGETEXT, Nothing, Nothing, Nothing, Nothing, 1,
                    CloudStreet.Reporting.Constants.AlignmentH.Left, CloudStreet.Reporting.Constants.AlignmentH.Left,
                    False, False, False, False,
                    Nothing, Nothing, Nothing, Nothing,
                    True)
            Else
                ' Named lineBreak argument takes an AlignmentH value, here left.
                column.AddItem(
                    "", DAL.Silos.Config.Fields.QUOTEPRICEDETAILSTEXT,
                    lineBreak:=CloudStreet.Reporting.Constants.AlignmentH.Left)
            End If

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

        Private Sub SignatureTextSection()
            ' Signed with the userName given to the constructor, not the order's
            ' SALEBYUSERDISPLAYNAME shown under FROM.
            _report.AddTextSection(
                String.Format("Best regards{0}{1}{2}", vbNewLine, vbNewLine, _userName)
            )
        End Sub

        Private Sub CompanyFooterTextSection()
            Dim section As New ListSection(_report.PageType, _configCacheItem.Data, Nothing, recordHeight:=20, showBorder:=False, showDataHeadings:=False, fontSizeH:=8.0, borderTop:=CloudStreet.Reporting.Constants.BorderType.Solid, borderBottom:=CloudStreet.Reporting.Constants.BorderType.Solid)

            'Columns
            Dim column As ListSectionColumn = section.NewColumn(paddingL:=30)
            ' Company footer text from config, passed a centre value for lineBreak; it is the last
            ' section added.
            column.AddItem(
                "", DAL.Silos.Config.Fields.COMPANYFOOTERTEXT,
                lineBreak:=CloudStreet.Reporting.Constants.AlignmentH.Center)

            _report.AddSection(section, spacerType:=CloudStreet.Reporting.Constants.SpacerType.Medium)
        End Sub

    End Class
End Namespace
