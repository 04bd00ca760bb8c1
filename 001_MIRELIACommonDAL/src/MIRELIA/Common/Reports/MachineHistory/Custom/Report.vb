' Builds an A4 landscape history report for one machine. The constructor fetches the machine
' record, its sales order lines and its issues as cache items, throwing CacheItemException if a
' fetch fails. It also takes the report title from the machine row and uses it as the document
' file name. GenerateReport then creates the CloudStreetReport bound to the machine table and
' calls the section routines in order. Each routine appends to the shared _report field, so
' GenerateReport must create that field before any of them runs.
Imports MIRELIA.Common.DAL
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Reports.MachineHistory.Custom

' ********************************************************************************************************
' Start of custom report code
' ********************************************************************************************************		

  Public Class Report
    Implements IReport

    ' ********************************************************************************************************
    ' Private member variables
    ' ********************************************************************************************************		

    Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport  ' This is the reference to the main object used to create each report.

    ''' <summary>
    ''' Set once in the constructor from the machine row; the same text is used for the page header
    ''' and for DocumentFileName.
    ''' </summary>
    Private ReadOnly _reportTitle As String  ' If you want a specific report name other than the default name for that report then change it here.

    ''' <summary>
    ''' The constructor checks that this fetch succeeded and returned exactly one row, so later code
    ''' reads Rows(0) without checking again.
    ''' </summary>
    Private ReadOnly _machineCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Only success is checked for this list; an empty list is allowed and leads to the spare parts
    ''' grid being left out.
    ''' </summary>
    Private ReadOnly _salesOrderLine_ListCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Holds the issues filtered by this machine alone; like the sales order lines, it may be
    ''' empty.
    ''' </summary>
    Private ReadOnly _issue_ListCacheItem As DAL.Framework.CacheItem

    ' ********************************************************************************************************
    ' Start of properties
    ' ********************************************************************************************************		

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    ' ********************************************************************************************************
    ' End of properties
    ' ********************************************************************************************************		

' ********************************************************************************************************
' Start of constructor
' ********************************************************************************************************		

    Public Sub New(machineID As Integer)

      ' The data layer reports failure through the cache item rather than by throwing, so the
      ' checks below are needed.
      _machineCacheItem = APSV.DataLayer.Machine.Get(machineID)
      If Not _machineCacheItem.Success Then Throw New CacheItemException(_machineCacheItem, False, False)
      ' A successful fetch that is not exactly one row also throws, with a different flag value,
      ' so no report is built for a missing or ambiguous machine.
      If Not _machineCacheItem.IsSingleRow Then Throw New CacheItemException(_machineCacheItem, True, False)

      _salesOrderLine_ListCacheItem = APSV.DataLayer.SalesOrderLine_List.Get(machineID, 3, Nothing)
      If Not _salesOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ListCacheItem, False, False)

      ' machineID goes in the fifth filter position; every other filter is Nothing.
      _issue_ListCacheItem = APSV.DataLayer.Issue_List.Get(Nothing, Nothing, Nothing, Nothing, machineID, Nothing, Nothing)
      If Not _issue_ListCacheItem.Success Then Throw New CacheItemException(_issue_ListCacheItem, False, False)

      ' Field(Of String) gives Nothing for a DBNull value, so a blank name and order number leave
      ' both the title and the file name as Nothing.
      _reportTitle = _machineCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Machine.Fields.MACHINEFULLNAMEANDORDERNO)

      ' DocumentFileName is a ReadOnly auto-property, so it can only be assigned here in the
      ' constructor.
      DocumentFileName = _reportTitle

    End Sub

' ********************************************************************************************************
' End of constructor
' ********************************************************************************************************	

    ' ********************************************************************************************************
    ' GenerateReport routine - start of report creation - sets the scene
    ' ********************************************************************************************************	

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

      ' A new report is created on every call, replacing any earlier one; the machine table is its
      ' data source.
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _machineCacheItem.Data)

      ' The call order sets the order of sections on the page: header, machine details, spare
      ' parts, then service history.
      HeaderFooterSection()

      MachineSection()

      ' Each grid routine also adds its own heading, so an empty list drops both the heading and
      ' the grid.
      If Not _salesOrderLine_ListCacheItem.IsEmpty Then SalesOrderLineGrid()

      If Not _issue_ListCacheItem.IsEmpty Then IssueGrid()

      Return _report

    End Function

    ' ********************************************************************************************************
    ' Section Routines
    ' ********************************************************************************************************		

    Private Sub HeaderFooterSection()

      _report.AddHeaderSection(CustomCommon.MireLiaHeader(_reportTitle))

    End Sub

    Private Sub MachineSection()

      ' The omitted positional arguments take their defaults; only the colours and the spacing are
      ' set.
      _report.AddTextSection(_machineCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Machine.Fields.MACHINEFULLNAME),
                             , , , , , , REPORTSV.ReportForeColour, REPORTSV.ReportBackColour,
                             fontType:=Nothing, spacerType:=SpacerType.Medium)

      ' This list is bound to the single machine row and shows each field as a label and value
      ' pair.
      Dim machineSectionList = New ListSection(_report.PageType, _machineCacheItem.Data, recordHeight:=20, fontSizeH:=8)

      ' Items are added in two columns, and each column lists its items in the order they are
      ' added.
      Dim col1 = machineSectionList.NewColumn(140, Nothing, 0, 30)
      Dim col2 = machineSectionList.NewColumn(140, Nothing, 0, 30)

      col1.AddItem("Machine Model:", DAL.Silos.Machine.Fields.MACHINEMODELNAME)
      col1.AddItem("Serial No:", DAL.Silos.Machine.Fields.SERIALNO)
      col1.AddItem("Client:", DAL.Silos.Machine.Fields.CLIENTNAME)
      col1.AddItem("Order No:", DAL.Silos.Machine.Fields.ORDERNO)
      col1.AddItem("Sale Type:", DAL.Silos.Machine.Fields.SALETYPENAME)
      col1.AddItem("Control System:", DAL.Silos.Machine.Fields.MACHINECONTROLSYSTEMNAME)
      col1.AddItem("Customer Order No:", DAL.Silos.Machine.Fields.CUSTOMERORDERNO)
      col1.AddItem("Supplier:", DAL.Silos.Machine.Fields.SUPPLIERNAME)
      ' This is the only item given a LabelColSpan.
      col1.AddItem("Specification Details:", DAL.Silos.Machine.Fields.SPECIFICATIONDETAILS, LabelColSpan:=8)

      ' "{0:n0}" shows a whole number with group separators, for example 1200 as "1,200" in an
      ' English culture; the date items show the short day name, a two-digit day, the short month
      ' name and a four-digit year.
      col2.AddItem("Warranty Months:", DAL.Silos.Machine.Fields.WARRANTYPERIOD, ItemFormat:="{0:n0}")
      col2.AddItem("Warranty Start Date:", DAL.Silos.Machine.Fields.WARRANTYSTARTDATE, ItemFormat:="{0:ddd dd MMM yyyy}")
      col2.AddItem("Warranty End Date:", DAL.Silos.Machine.Fields.WARRANTYENDDATE, ItemFormat:="{0:ddd dd MMM yyyy}")
      ' An empty label with no field leaves a blank row that separates the warranty group from the
      ' installation group.
      col2.AddItem("", Nothing)
      col2.AddItem("Installation Date:", DAL.Silos.Machine.Fields.INSTALLATIONDATE, ItemFormat:="{0:ddd dd MMM yyyy}")
      col2.AddItem("Installation Pack:", DAL.Silos.Machine.Fields.INSTALLATIONPACK)
      col2.AddItem("Inst. Pack Date Sent:", DAL.Silos.Machine.Fields.INSTALLATIONPACKSENTDATE, ItemFormat:="{0:ddd dd MMM yyyy}")
      col2.AddItem("", Nothing)
      col2.AddItem("NC Model:", DAL.Silos.Machine.Fields.NCMODEL)
      col2.AddItem("NC Serial No:", DAL.Silos.Machine.Fields.NCSERIALNO)
      col2.AddItem("NC Control Unit:", DAL.Silos.Machine.Fields.NCCONTROLUNIT)
      col2.AddItem("OEM No:", DAL.Silos.Machine.Fields.OEMNO)
      col2.AddItem("COA No:", DAL.Silos.Machine.Fields.COANO)
      col2.AddItem("Main A Software:", DAL.Silos.Machine.Fields.MAINASOFTWARE)
      col2.AddItem("Main B Software:", DAL.Silos.Machine.Fields.MAINBSOFTWARE)
      col2.AddItem("Ladder:", DAL.Silos.Machine.Fields.LADDER)

      ' A High spacer follows this section, before the optional grids.
      _report.AddSection(machineSectionList, SpacerType.High)

    End Sub

    Private Sub SalesOrderLineGrid()

      _report.AddTextSection("Spare Parts", fontType:=Nothing, spacerType:=SpacerType.Medium)

      ' One row is shown per sales order line, with horizontal grid lines and 8-point text.
      Dim prtSect = New GridSection(_report.PageType, _salesOrderLine_ListCacheItem.Data,
                                    SubType:=ListSubTypes.GridLines_Horizontal,
                                    fontsizePoint:=8, GrandTotalAtTop:=False,
                                    SummaryCaption:="Total")

      ' No widths are given for these three columns, so the GridSection decides them.
      prtSect.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORDERNO, Caption:="Order No")
      prtSect.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.PARTCODE, Caption:="Code")
      prtSect.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.PARTNAME, Caption:="Description")

      _report.AddSection(prtSect, SpacerType.High)

    End Sub

    Private Sub IssueGrid()

      _report.AddTextSection("Service History", fontType:=Nothing, spacerType:=SpacerType.Medium)

      ' Uses the same grid settings as the spare parts grid, but is bound to the issue list.
      Dim serviceGridSect = New GridSection(_report.PageType, _issue_ListCacheItem.Data,
                                            SubType:=ListSubTypes.GridLines_Horizontal,
                                            fontsizePoint:=8, GrandTotalAtTop:=False,
                                            SummaryCaption:="Total")

      ' The short columns get fixed widths; the issue title column has none and is sized by the
      ' GridSection.
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.ISSUENUMBER, Caption:="Issue No", Width:=55)
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.ISSUETITLE, Caption:="Issue:")
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.ACTIONPRIORITYNAME, Caption:="Priority", Width:=90)
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.ISSUESTATUSNAME, Caption:="Status", Width:=70)
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.COMPLETEDDATE, Caption:="Date Completed", Width:=100, ItemFormat:="{0:ddd dd MMM yyyy}")
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.FULLJOBNUMBER, Caption:="Service Call", Width:=80)
      serviceGridSect.AddColumn(DAL.Silos.Issue_List.Fields.COMPLETEDBYUSERDISPLAYNAME, Caption:="Engineer", Width:=160)

      ' The long details text is added through AddDetailColumn instead of as a normal column, with
      ' word wrap turned on.
      serviceGridSect.AddDetailColumn(ColumnType.LongString,
                                      DAL.Silos.Issue_List.Fields.ISSUEDETAILS,
                                      Caption:="Details:", ItemWordWrap:=True)

      ' A High spacer is added after the last section as well.
      _report.AddSection(serviceGridSect, SpacerType.High)

    End Sub


  End Class

' ********************************************************************************************************
' End of custom report code
' ********************************************************************************************************

End Namespace
