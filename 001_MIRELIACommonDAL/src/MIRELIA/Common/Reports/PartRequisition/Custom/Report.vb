' Builds a printable A4 portrait spare-parts requisition form for one sales order. The constructor
' loads the sales order, its part lines, its machine lines and the order's client into cache
' items, throws CacheItemException if a load fails, and sets the output file name. GenerateReport
' then creates a new report and adds sections in a fixed order. Each section method reads the
' cache items loaded by the constructor and writes into _report, so the section methods only work
' after GenerateReport has created it. Several sections carry only labels and no data, leaving
' boxes to fill in by hand.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Constants
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Silos

Namespace Global.MIRELIA.Common.Reports.PartRequisition.Custom
''' <summary>
''' Spare parts requisition form for a sales order.
''' </summary>
''' <remarks></remarks>
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it. Each call to GenerateReport replaces it with
    ''' a new report, so sections from an earlier call are not carried over.
    ''' </summary>
    Private _report As CloudStreetReport

    ''' <summary>
    ''' Loaded once in the constructor and only read afterwards. The sales order and client items
    ''' are checked to hold exactly one row. The part list and machine items are only checked for
    ''' success, so they may hold any number of rows.
    ''' </summary>
    Private ReadOnly _salesOrderCacheItem As Framework.CacheItem
    Private ReadOnly _salesOrderLine_ListCacheItem As Framework.CacheItem
    Private ReadOnly _salesOrderLine_MachineCacheItem As Framework.CacheItem

    Private ReadOnly _clientCacheItem As Framework.CacheItem

    ''' <summary>
    ''' Set in the constructor to "PartsRequisition_" followed by ORDERNO from the first part line,
    ''' or SERIALNUMBER when ORDERNO is Nothing. For example, a null ORDERNO and a SERIALNUMBER of
    ''' "X1" give "PartsRequisition_X1". If both values come back Nothing, the name is just the
    ''' prefix.
    ''' </summary>
    Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName

    ''' <summary>
    ''' The nullable id is passed unchanged to every data-layer call below.
    ''' </summary>
    Public Sub New(ByVal salesOrderID As Integer?)
        ' Fetch data needed for the report, throwing an error if fetching the cache is not successful.

        ' Fetch SalesOrder data
        _salesOrderCacheItem = Helpers.APSV.DataLayer.SalesOrder.Get(salesOrderID)
        ' A failed fetch and a wrong row count are reported as separate exceptions. The second
        ' constructor argument is True only for the row-count case.
        If Not _salesOrderCacheItem.Success Then Throw New CacheItemException(_salesOrderCacheItem, False, False)
        If Not _salesOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_salesOrderCacheItem, True, False)

        'Fetch list part's data
        _salesOrderLine_ListCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_List.Get(Nothing, Nothing, salesOrderID)
        ' An empty part list is accepted here; the file name code reads its first row through
        ' SafeRows and null-conditional access.
        If Not _salesOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ListCacheItem, False, False)

        'Fetch machine's data
        _salesOrderLine_MachineCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_Machine.Get(salesOrderID)
        If Not _salesOrderLine_MachineCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_MachineCacheItem, False, False)

        ' Fetch Client data
        _clientCacheItem = Helpers.APSV.DataLayer.Client.Get(Nothing, _salesOrderCacheItem.Data.Rows(0).Field(Of Integer?)(SalesOrder.Fields.CLIENTID), Nothing, Nothing)
        ' The client lookup above reads Rows(0) of the sales order, so it must come after the
        ' IsSingleRow check has confirmed that row exists.
        If Not _clientCacheItem.Success Then Throw New CacheItemException(_clientCacheItem, False, False)
        If Not _clientCacheItem.IsSingleRow Then Throw New CacheItemException(_clientCacheItem, True, False)

        ' Set the filename of the resulting report
        DocumentFileName = String.Format("PartsRequisition_{0}",
                                         If(GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(SalesOrderLine_List.Fields.ORDERNO),
                                            GeneralHelpers.SafeRows(_salesOrderLine_ListCacheItem.Data, 0)?.Field(Of String)(SalesOrderLine_List.Fields.SERIALNUMBER)))

    End Sub

    ''' <summary>
    ''' The order of the calls below is the order in which the sections are added to the report.
    ''' Each method relies on _report having been assigned on the first line.
    ''' </summary>
    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

        ' Change the page type here if necessary.
        _report = New CloudStreetReport(PageTypes.A4_Portrait)

        ' Add whatever sections are needed top produce the output to the page type above.
        'ADD all section add here
        ' ------------------------
        'Add company Name
        CompanyNameTextSection()
        'Add instruction
        InstructionTextSection()
        'Add Report Title
        TitleTextSection()
        'Add SalesOrder's data
        SalesOrderSection()
        'Add client's data
        ClientSection()
        'Add Machine's data
        SalesOrderLine_MachineSection()
        'Add Authorisation
        SalesOrder_AuthorisationSection()
        'Add order's form
        OrderFormSection()
        'Add gris spare part
        SalesOrderLine_SparePartGrid()
        'Add spetial instruction
        SalesOrder_SpecialInstructionsSection()
        ' ------------------------
        ' Return the CloudStreetReport object.
        Return _report

    End Function

    ''' <summary>
    ''' comapany'name Text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CompanyNameTextSection()
        ' The company name is fixed text, not read from any fetched data.
        _report.AddTextSection(
                Text:="MireLia Machine Tools Ltd",
                FontSizePoint:=Nothing,
                AlignmentH:=AlignmentH.Center,
                BorderType:=AbstractBorderType.None_,
                Bold:=True
            )
    End Sub
    ''' <summary>
    ''' instruction Text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InstructionTextSection()
        ' Arguments are passed by position here. The trailing True has no counterpart in the
        ' named-argument calls, so check the AddTextSection signature before reordering these
        ' arguments.
        _report.AddTextSection(
                "PLEASE FILL IN ALL SECTIONS OR NO PARTS WILL BE SUPPLIED",
                Nothing,
                AlignmentH.Left,
                AbstractBorderType.None_,
                True,
                True
            )
    End Sub
    ''' <summary>
    ''' Title Text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TitleTextSection()
        ' Takes the same positional arguments as the instruction line but is centred instead of
        ' left-aligned.
        _report.AddTextSection(
                "SPARES REQUISITION FORM",
                Nothing,
                AlignmentH.Center,
                AbstractBorderType.None_,
                True,
                True
            )
    End Sub

    ''' <summary>
    ''' Order's information
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SalesOrderSection()

        ' The four list sections in this class use the same constructor arguments except for the
        ' data table. This one is bound to the single sales order row.
        Dim tblSalesOrder = New ListSection(
                _report.PageType,
                _salesOrderCacheItem.Data,
                Nothing,
                20,
                False,
                False,
                8,
                BorderType.TopLeftRightBottom,
                BorderType.TopLeftRightBottom
            )

        With tblSalesOrder
            Const labelWidth As Integer = 120
            Const model_widthvalue As Integer = 200
            Const marginR As Integer = 0
            Const padding As Integer = 30
            ' Only the first column gets a separate value width of 200. Both columns use a label
            ' width of 120, no right margin and a left padding of 30.
            Dim col1 = .NewColumn(width:=labelWidth, width_value:=model_widthvalue, marginR:=marginR, paddingL:=padding)
            col1.AddItem(label:="CUSTOMER", fieldName:=SalesOrder.Fields.CLIENTNAME, fixedWidthColumn:=True)
            Dim col2 = .NewColumn(width:=labelWidth, marginR:=marginR, paddingL:=padding)
            ' The format string shows the date as a two-digit day, an abbreviated month name and a
            ' four-digit year.
            col2.AddItem(label:="DATE", fieldName:=SalesOrder.Fields.ORDERDATETIME, ItemFormat:="{0:dd MMM yyyy}", fixedWidthColumn:=True)
        End With

        'Add to doc
        _report.AddSection(tblSalesOrder)

    End Sub

    ''' <summary>
    ''' Bound to the client table, which the constructor has already checked holds exactly one row.
    ''' </summary>
    Private Sub ClientSection()
        Dim tblClient = New ListSection(
                _report.PageType,
                _clientCacheItem.Data,
                Nothing,
                20,
                False,
                False,
                8,
                BorderType.TopLeftRightBottom,
                BorderType.TopLeftRightBottom
           )


        With tblClient
            Const labelWidth As Integer = 120
            Const marginR As Integer = 0
            Const padding As Integer = 30
            Dim col1 = .NewColumn(width:=labelWidth, marginR:=marginR, paddingL:=padding)
            ' A single full-width column showing only the client's main full address.
            col1.AddItem(label:="DELIVERY ADDRESS", fieldName:=DAL.Silos.Client.Fields.MAINFULLADDRESS, fixedWidthColumn:=True)
        End With

        'Add to doc
        _report.AddSection(tblClient)
    End Sub

    ''' <summary>
    ''' Bound to the machine lines of the order. The constructor checks only that this fetch
    ''' succeeded, not how many rows it returned.
    ''' </summary>
    Private Sub SalesOrderLine_MachineSection()

        Dim tblSalesOrderLine_Machine = New ListSection(
                _report.PageType,
                _salesOrderLine_MachineCacheItem.Data,
                Nothing,
                20,
                False,
                False,
                8,
                BorderType.TopLeftRightBottom,
                BorderType.TopLeftRightBottom
                )

        With tblSalesOrderLine_Machine
            Const labelWidth As Integer = 120
            Const model_widthvalue As Integer = 200
            Const marginR As Integer = 0
            Const padding As Integer = 30
            ' Model and serial number come from the data. The second column below has no field
            ' names, so it shows labels only.
            Dim col1 = .NewColumn(width:=labelWidth, width_value:=model_widthvalue, marginR:=marginR, paddingL:=padding)
            col1.AddItem(label:="M/C MODEL", fieldName:=SalesOrderLine_Machine.Fields.MACHINEMODELNAME, fixedWidthColumn:=True)
            col1.AddItem(label:="SERIAL NO", fieldName:=SalesOrderLine_Machine.Fields.SERIALNO, fixedWidthColumn:=True)
            Dim col2 = .NewColumn(width:=labelWidth, marginR:=marginR, paddingL:=padding)
            ' The empty first item pairs with M/C MODEL, so "M/C PO No" sits on the same row as
            ' SERIAL NO and is left blank for writing in.
            col2.AddItem(label:="", fixedWidthColumn:=True)
            col2.AddItem(label:="M/C PO No", fixedWidthColumn:=True)
        End With

        'Add to doc
        _report.AddSection(tblSalesOrderLine_Machine)

    End Sub
    ''' <summary>
    ''' Order's Authorisation
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SalesOrder_AuthorisationSection()
        ' Reuses the sales order row already shown in SalesOrderSection, this time for the contact
        ' name and the sale user's display name.
        Dim tblAuthorisation = New ListSection(
                _report.PageType,
                _salesOrderCacheItem.Data,
                Nothing,
                20,
                False,
                False,
                8,
                BorderType.TopLeftRightBottom,
                BorderType.TopLeftRightBottom
            )

        With tblAuthorisation
            Const labelWidth As Integer = 120
            Const model_widthvalue As Integer = 200
            Const marginR As Integer = 0
            Const padding As Integer = 30
            Dim col1 = .NewColumn(width:=labelWidth, width_value:=model_widthvalue, marginR:=marginR, paddingL:=padding)
            col1.AddItem(label:="REQUESTED BY", fieldName:=SalesOrder.Fields.CLIENTCONTACTNAME, fixedWidthColumn:=True)
            Dim col2 = .NewColumn(width:=labelWidth, marginR:=marginR, paddingL:=padding)
            col2.AddItem(label:="AUTHORISED", fieldName:=SalesOrder.Fields.SALEBYUSERDISPLAYNAME, fixedWidthColumn:=True)
        End With

        'Add to doc
        _report.AddSection(tblAuthorisation)

    End Sub
    ''' <summary>
    ''' Create  Sale order form
    ''' Note: -no recover data from db use static text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OrderFormSection()
        ' No data table is passed, so the labels below form a blank tick-box form.
        Dim tblOrderForm = New ListSection(
                 _report.PageType,
                 Nothing,
                 Nothing,
                 20,
                 False,
                 False,
                 8,
                 BorderType.TopLeftRightBottom,
                 BorderType.TopLeftRightBottom
             )

        With tblOrderForm
            ' These widths differ from the other list sections: wider labels (250) and a narrower
            ' first-column value (70).
            Const labelWidth As Integer = 250
            Const model_widthvalue As Integer = 70
            Const marginR As Integer = 0
            Const padding As Integer = 30
            Dim col1 = .NewColumn(width:=labelWidth, width_value:=model_widthvalue, marginR:=marginR, paddingL:=padding)
            ' GeneralHelpers.Space pads between two captions that share one cell. Changing its
            ' count shifts where the second caption appears.
            col1.AddItem(label:="Y.M.U.K. COST - CUST" & GeneralHelpers.Space(10) & "Tick Box", fixedWidthColumn:=True)
            col1.AddItem(label:="SHOWROOM" & vbNewLine & "P.O. No.", fixedWidthColumn:=True)
            col1.AddItem(label:="RE-CHARGE JAPAN", fixedWidthColumn:=True)
            col1.AddItem(label:="CHARGE TO CUSTOMER" & GeneralHelpers.Space(12) & "ORDER NO.", fixedWidthColumn:=True)
            col1.AddItem(label:="TOOLING WITH M/C", fixedWidthColumn:=True)
            col1.AddItem(label:="ON LOAN (S.O.R.)", fixedWidthColumn:=True)
            Dim col2 = .NewColumn(width:=labelWidth, marginR:=marginR, paddingL:=padding)
            ' This item uses the positional overload and shows the sale user's display name. The
            ' second column has seven items against six in the first, so this header row pushes
            ' the later labels down by one row.
            col2.AddItem("For office use only", SalesOrder.Fields.SALEBYUSERDISPLAYNAME, Nothing, Nothing, Nothing, Nothing, 1, AlignmentH.Left, AlignmentH.Left, False, False, True)
            col2.AddItem(label:="Customer Code", fieldName:=SalesOrder.Fields.ORDERDATETIME, ItemFormat:="{0:dd MMM yyyy}", fixedWidthColumn:=True)
            col2.AddItem(label:="", fixedWidthColumn:=True)
            col2.AddItem(label:="Due Date" & GeneralHelpers.Space(12) & "P.O.", fixedWidthColumn:=True)
            col2.AddItem(label:="Supplier", fixedWidthColumn:=True)
            col2.AddItem(label:="Sales O.No.", fixedWidthColumn:=True)
            col2.AddItem(label:="", fixedWidthColumn:=True)
        End With

        'Add to doc
        _report.AddSection(tblOrderForm)

    End Sub
    ''' <summary>
    ''' grid List parts
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SalesOrderLine_SparePartGrid()

        ' One grid row is built from each part line. An empty part list still passes the
        ' constructor's checks.
        Dim gridOrderLine_SparePart = New GridSection(
                pageType:=_report.PageType,
                dt:=_salesOrderLine_ListCacheItem.Data,
                borderType:=AbstractBorderType.TopLeftRightBorders,
                fontsizePoint:=8,
                SummaryCaption:="Total" '' (displays next to the total amount)
            )

        ' The three data columns are bound by field name and have their borders set to an empty
        ' string.
        With gridOrderLine_SparePart
            '         col Part Description
            .AddColumn(SalesOrderLine_List.Fields.PARTNAME, ColumnType.Text, Caption:="DESCRIPTION", border:="")
            '        col Part Code
            .AddColumn(SalesOrderLine_List.Fields.PARTCODE, ColumnType.Text, Caption:="PART CODE", border:="")

            '           col Part quantity
            .AddColumn(SalesOrderLine_List.Fields.QUANTITY, ColumnType.Text, alignmentCell:=AlignmentH.Center, Caption:="QUANTITY", border:="",
                      alignmentHeader:=AlignmentH.Center)
            'add 2 column blank
            .AddBlankColumn(80, "PRICE")
            ' PRICE and DELIVERY are unbound columns 80 wide, left blank for filling in by hand.
            .AddBlankColumn(80, "DELIVERY")
        End With
        'Add grid to the document 
        _report.AddSection(gridOrderLine_SparePart)

    End Sub

    ''' <summary>
    ''' Adds a bold centred heading, then the special instructions text below it in plain weight.
    ''' </summary>
    Private Sub SalesOrder_SpecialInstructionsSection()

        _report.AddTextSection(
                Text:="SPECIAL INSTRUCTIONS (DELIVERY) ETC.",
                FontSizePoint:=Nothing,
                AlignmentH:=AlignmentH.Center,
                BorderType:=AbstractBorderType.None_,
                Bold:=True
            )

        ' Reads Rows(0) directly; the constructor's IsSingleRow check guarantees that row exists.
        _report.AddTextSection(
                Text:=_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder.Fields.SPECIALINSTRUCTIONS),
                FontSizePoint:=Nothing,
                AlignmentH:=AlignmentH.Center,
                BorderType:=AbstractBorderType.None_,
                Bold:=False
            )
    End Sub

End Class
End Namespace
