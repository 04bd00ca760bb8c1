' Fills pre-laid-out Excel worksheets, through EPPlus, for four kinds of job report: installation,
' demonstration, service and planned-maintenance service. Each report starts from one job-details
' DataRow and adds data fetched from the data layer by job id and engineer id. Every Create method
' writes fixed cell positions, so each must be given a sheet built from the template it expects.
' The service report also flows issue and action text across extra sheets made by StartNewPage,
' with the sheet, cursor and counters shared by reference. The PM report hands each checklist line
' to SetActions. Nothing here saves the workbook.
Imports MIRELIA.Common.DAL
Imports System.Text.RegularExpressions
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace Global.MIRELIA.Common.Helpers
''' <summary>
''' Holds no state between calls. Each report call runs its own data-layer queries and writes only
''' into the workbook or worksheet it is given.
''' </summary>
Public Module CustomJobHelper

  ''' <summary>
  ''' Writes an installation report into wks. The row must carry the Job_FullDetails columns read
  ''' below. jobId and engineerUid go straight into the issue-action and timesheet queries, so
  ''' Nothing is passed through to those calls as it is.
  ''' </summary>
  Public Sub CreateInstallationReport(wks As ExcelWorksheet, row As DataRow, jobId As Integer?, engineerUid As Integer?)

    Dim rng As ExcelRange

    ' Basic job details
    rng = wks.Cells(10, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CLIENTNAME)
    rng = wks.Cells(11, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS1)
    rng = wks.Cells(12, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS2)
    rng = wks.Cells(13, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS3)
    rng = wks.Cells(14, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(15, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.PHONE)
    rng = wks.Cells(10, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.FULLJOBNUMBER)
    rng = wks.Cells(11, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    ' The job date is written as text, not as an Excel date. The format is a two-digit day, the
    ' abbreviated month name and a two-digit year, separated by hyphens. The cell is left
    ' untouched when the date is null.
    rng = wks.Cells(12, 15) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.JOBDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.JOBDATE).Value.ToString("dd-MMM-yy")
    rng = wks.Cells(13, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINEMODELNAME)
    rng = wks.Cells(14, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.SERIALNO)
    rng = wks.Cells(15, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINECONTROLSYSTEMNAME)

    ' Lathe-specific fields
    rng = wks.Cells(18, 7) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISXZVALUELATHE)
    rng = wks.Cells(18, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISXYVALUELATHE)
    rng = wks.Cells(18, 17) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISYZVALUELATHE)

    ' Machining centre specific fields
    rng = wks.Cells(21, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISYZVALUEMACHININGCENTRE)
    rng = wks.Cells(21, 10) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISXZVALUEMACHININGCENTRE)
    rng = wks.Cells(21, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISXYVALUEMACHININGCENTRE)
    rng = wks.Cells(21, 16) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISYVALUEMACHININGCENTRE)
    rng = wks.Cells(21, 18) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ISXVALUEMACHININGCENTRE)

    ' Checkbox (Yes/No) fields - Column B
    rng = wks.Cells(25, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMANUALSCHECKED) Then rng.Value = "X"
    rng = wks.Cells(27, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISACCTESTCHARTCHECKED) Then rng.Value = "X"
    rng = wks.Cells(29, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISPARAMETERLISTCHECKED) Then rng.Value = "X"
    rng = wks.Cells(31, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISNAMEPLATESCHECKED) Then rng.Value = "X"
    rng = wks.Cells(33, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISTOOLKITCHECKED) Then rng.Value = "X"
    rng = wks.Cells(35, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISTOOLINGCHECKED) Then rng.Value = "X"
    rng = wks.Cells(37, 2) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISOPTIONSCHECKED) Then rng.Value = "X"
    ' Checkbox (Yes/No) fields - Column G
    rng = wks.Cells(25, 7) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISDATAPARAMETERSBACKEDUPCHECKED) Then rng.Value = "X"
    rng = wks.Cells(27, 7) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMCBOLTEDDOWNCHECKED) Then rng.Value = "X"
    rng = wks.Cells(29, 7) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHINEFULLYCLEANEDCHECKED) Then rng.Value = "X"
    rng = wks.Cells(33, 7) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHINEFULLYOPERATIONALCHECKED) Then rng.Value = "X"
    rng = wks.Cells(35, 7) : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISSAFETYFUNCTIONSOPERATIONALCHECKED) Then rng.Value = "X"

    ' NC details
    rng = wks.Cells(25, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.NCMODEL)
    rng = wks.Cells(27, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.NCSERIALNO)
    rng = wks.Cells(29, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.NCCONTROLUNIT)
    rng = wks.Cells(31, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.OEMNO)
    rng = wks.Cells(35, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.COANO)
    rng = wks.Cells(37, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINASOFTWARE)
    rng = wks.Cells(39, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINBSOFTWARE)
    rng = wks.Cells(41, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.LADDER)

    ' Comments (multi-line)
    rng = wks.Cells(55, 1) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERREMARKS)
    ' Each action's text is followed by two CRLFs, so entries are separated by a blank line and
    ' the string ends with one. An empty or missing table leaves "" to be written.
    Dim issueList$ = ""
    ' Fetches the issue actions for jobId. The first two arguments are fixed as shown and are the
    ' same in every report here.
    Dim dtIssueActionList = APSV.DataLayer.IssueAction_List.Get(True, Nothing, jobId).Data
    If GeneralHelpers.IsNotEmpty(dtIssueActionList) Then
      For Each drItem As DataRow In dtIssueActionList.Rows
        issueList &= drItem.Field(Of String)(DAL.Silos.IssueAction_List.Fields.ACTIONDETAILS) & vbCrLf & vbCrLf
      Next
    End If
    ' The accumulated list is written as one value into N45.
    rng = wks.Cells(45, 14) : rng.Value = issueList

    'Signature area
    rng = wks.Cells(63, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells(63, 17) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")
    rng = wks.Cells(65, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(65, 17) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")

    ' Time sheet
    Dim dtData = APSV.DataLayer.Timesheet.Get(engineerUid, jobId, Nothing).Data
    If GeneralHelpers.IsNotEmpty(dtData) Then
      ' tsDate holds the last date written. It starts as Nothing, so the first dated row always
      ' differs from it.
      Dim tsDate As Date?
      For Each row1 As DataRow In dtData.Rows
        ' Rows without a timesheet date are skipped entirely and do not reset tsDate.
        If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).HasValue Then
          ' Object.Equals compares the boxed dates, so only the first of several consecutive rows
          ' with the same date is written. A date that reappears after a different date is written
          ' again.
          If Not Object.Equals(tsDate, row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)) Then
            tsDate = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)
            ' DayOfWeek runs from Sunday = 0 to Saturday = 6, so entries land in rows 44 to 50.
            ' For example, a Wednesday (3) goes to row 47. Dates in different weeks that share a
            ' weekday map to the same row, and the later one overwrites the earlier.
            Dim xlRow As Integer = 44+tsDate.Value.DayOfWeek
            wks.Cells(xlRow, 5).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).Value.ToString("dd/MM/yy")
            ' The escaped colon in "HH\:mm" is a literal colon rather than the culture's time
            ' separator, and HH gives 24-hour time. Time in goes to column F and time out to
            ' column I.
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).HasValue Then wks.Cells(xlRow, 6).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).Value.ToString("HH\:mm")
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).HasValue Then wks.Cells(xlRow, 9).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).Value.ToString("HH\:mm")
            ' Hours are written as numbers into J and K. A null leaves the cell empty. The "0.00"
            ' format shows two decimals, so 7.5 displays as 7.50.
            wks.Cells(xlRow, 10).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.WORKHOURS)
            wks.Cells(xlRow, 11).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.TRAVELHOURS)
            wks.Cells(xlRow, 10).Style.Numberformat.Format = "0.00"
            wks.Cells(xlRow, 11).Style.Numberformat.Format = "0.00"
          End If
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Writes a demonstration report. The header cells match the installation report, except that it
  ''' uses the machine's full name and a dd/MM/yy job date. It adds operators, demonstrated items
  ''' and customer remarks, and its lower sections sit one or more rows further down.
  ''' </summary>
  Public Sub CreateDemonstrationReport(wks As ExcelWorksheet, row As DataRow, jobId As Integer?, engineerUid As Integer?)

    Dim rng As ExcelRange

    ' Basic job details
    rng = wks.Cells(10, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CLIENTNAME)
    rng = wks.Cells(11, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS1)
    rng = wks.Cells(12, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS2)
    rng = wks.Cells(13, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS3)
    rng = wks.Cells(14, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(15, 5) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.PHONE)
    rng = wks.Cells(10, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.FULLJOBNUMBER)
    rng = wks.Cells(11, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells(12, 15) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.JOBDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.JOBDATE).Value.ToString("dd/MM/yy")
    rng = wks.Cells(13, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINEFULLNAME)
    rng = wks.Cells(14, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.SERIALNO)
    rng = wks.Cells(15, 15) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINECONTROLSYSTEMNAME)

    ' Operator(s)
    Dim i% = 1
    Dim dtOperators = APSV.DataLayer.JobOperator.Get(jobId).Data
    If GeneralHelpers.IsNotEmpty(dtOperators) Then
      For Each row1 As DataRow In dtOperators.Rows
        ' Slots 1 to 3 are E18 to E20 and slots 4 to 6 are N18 to N20. No other value matches a
        ' case. From the seventh operator on, rng keeps the sixth slot's cell, so later names are
        ' written there.
        Select Case i
          Case 1
            rng = wks.Cells(18, 5)
          Case 2
            rng = wks.Cells(19, 5)
          Case 3
            rng = wks.Cells(20, 5)
          Case 4
            rng = wks.Cells(18, 14)
          Case 5
            rng = wks.Cells(19, 14)
          Case 6
            rng = wks.Cells(20, 14)
        End Select
        ' OPERATORNAME is written as a string. A null name clears the slot.
        rng.Value = row1.Field(Of String)(DAL.Silos.JobOperator.Fields.OPERATORNAME)
        i += 1
      Next
    End If

    ' Yes/No checkboxes
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISOPERATIONPANELCHECKED) Then rng = wks.Cells(24, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISDISPLAYSCREENSCHECKED) Then rng = wks.Cells(26, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISSAFETYOPERATIONSCHECKED) Then rng = wks.Cells(28, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISTOOLEYETOOLLENGTHCALIBRATIONCHECKED) Then rng = wks.Cells(30, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISTOOLSETTINGCHECKED) Then rng = wks.Cells(32, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISPROGRAMMINGASSISTANCECHECKED) Then rng = wks.Cells(34, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHINECOMPONENTSETUPCHECKED) Then rng = wks.Cells(36, 2) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHININGOFCOMPONENTCHECKED) Then rng = wks.Cells(24, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISCOOLANTANDOILREFILPOINTSCHECKED) Then rng = wks.Cells(26, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISCOOLANTSYSTEMCHECKED) Then rng = wks.Cells(28, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISALARMPROCEDURECHECKED) Then rng = wks.Cells(30, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISDIAGNOSTICPROCEDURECHECKED) Then rng = wks.Cells(32, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISRELATIVEPARAMETERCHECKED) Then rng = wks.Cells(34, 11) : rng.Value = "X"
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISPROBINGSYSTEMCHECKED) Then rng = wks.Cells(36, 11) : rng.Value = "X"

    ' Optional stuff demonstrated
    Dim iRow = 1
    Dim dtAdditionalDemoItems = APSV.DataLayer.AdditionalDemoItem.Get(jobId).Data
    If GeneralHelpers.IsNotEmpty(dtAdditionalDemoItems) Then
      For Each row1 As DataRow In dtAdditionalDemoItems.Rows
        Select Case iRow
          Case 1
            rng = wks.Cells(40, 4)
          Case 2
            rng = wks.Cells(41, 4)
          Case 3
            rng = wks.Cells(42, 4)
          Case 4
            rng = wks.Cells(43, 4)
          Case 5
            rng = wks.Cells(40, 13)
          Case 6
            rng = wks.Cells(41, 13)
          Case 7
            rng = wks.Cells(42, 13)
          Case 8
            rng = wks.Cells(43, 13)
        End Select
        rng.Value = row1.Field(Of String)(DAL.Silos.AdditionalDemoItem.Fields.ADDITIONALDEMOITEMNAME)
        iRow += 1
      Next
    End If

    ' Comments (multi-line)
    rng = wks.Cells(56, 1) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERREMARKS)
    rng = wks.Cells(63, 1) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CUSTOMERREMARKS)
    Dim issueList$ = ""
    Dim dtIssueActionList = APSV.DataLayer.IssueAction_List.Get(True, Nothing, jobId).Data
    If GeneralHelpers.IsNotEmpty(dtIssueActionList) Then
      For Each drItem As DataRow In dtIssueActionList.Rows
        issueList &= drItem.Field(Of String)(DAL.Silos.IssueAction_List.Fields.ACTIONDETAILS) & vbCrLf & vbCrLf
      Next
    End If
    ' The issue list goes to N46, one row lower than in the installation report.
    rng = wks.Cells(46, 14) : rng.Value = issueList

    ' Signature area
    rng = wks.Cells(71, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells(71, 17) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")
    rng = wks.Cells(73, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(73, 17) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")

    ' Time sheet
    Dim dtData = APSV.DataLayer.Timesheet.Get(engineerUid, jobId, Nothing).Data
    If GeneralHelpers.IsNotEmpty(dtData) Then
      Dim tsDate As Date?
      For Each row1 As DataRow In dtData.Rows
        If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).HasValue Then
          If Not Object.Equals(tsDate, row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)) Then
            tsDate = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)
            Dim xlRow As Integer = 45+tsDate.Value.DayOfWeek
            wks.Cells(xlRow, 5).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).Value.ToString("dd/MM/yy")
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).HasValue Then wks.Cells(xlRow, 6).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).Value.ToString("HH\:mm")
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).HasValue Then wks.Cells(xlRow, 8).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).Value.ToString("HH\:mm")
            wks.Cells(xlRow, 9).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.WORKHOURS)
            wks.Cells(xlRow, 10).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.TRAVELHOURS)
            wks.Cells(xlRow, 9).Style.Numberformat.Format = "0.00"
            wks.Cells(xlRow, 10).Style.Numberformat.Format = "0.00"
          End If
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Writes a service report. The workbook is needed because action text can spill onto copies of
  ''' its first sheet. wks receives the header and the first page of action text. Everything from
  ''' the operational checkboxes on is written to Worksheets(1), and the sheets are then sorted by
  ''' name.
  ''' </summary>
  Public Sub CreateServiceReport(wkb As ExcelWorkbook, wks As ExcelWorksheet, row As DataRow, jobId As Integer?, engineerUid As Integer?)

    Dim rng As ExcelRange

    ' Basic job details
    rng = wks.Cells(9, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CLIENTNAME)
    rng = wks.Cells(10, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS1)
    rng = wks.Cells(11, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS2)
    rng = wks.Cells(12, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS3)
    rng = wks.Cells(13, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(15, 3) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.PHONE)
    rng = wks.Cells(9, 12) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.FULLJOBNUMBER)
    rng = wks.Cells(10, 11) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    ' The date cell here comes from LASTTIMESHEETDATE, not JOBDATE.
    rng = wks.Cells(11, 11) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.LASTTIMESHEETDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.LASTTIMESHEETDATE).Value.ToString("dd/MM/yy")
    rng = wks.Cells(12, 11) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINEMODELNAME)
    rng = wks.Cells(13, 11) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINECONTROLSYSTEMNAME)
    rng = wks.Cells(15, 11) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.SERIALNO)
    ' The client order number goes into M11.
    rng = wks.Cells(11, 13) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CLIENTORDERNUMBER)
    ' The single-line If/Else selects M12 on both branches, so "YES" or "NO" is always written
    ' there.
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISWARRANTY) Then rng = wks.Cells(12, 13) : rng.Value = "YES" Else rng = wks.Cells(12, 13) : rng.Value = "NO"
    ' Exactly one mark is set: N13 when the job is complete, N15 otherwise.
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISCOMPLETE) Then rng = wks.Cells(13, 14) : rng.Value = "X" Else rng = wks.Cells(15, 14) : rng.Value = "X"

    ' Core report contents
    ' All about getting the actions (issues) data and flowing it onto multiple pages, writing continuation page names in to worksheet etc.
    Dim dtIssuesActions = APSV.DataLayer.JobIssueAction_Details.Get(jobId).Data
    ' The cursor starts at B19, the first action-text row. After each write it moves down one row
    ' using rng.End.Row + 1.
    rng = wks.Cells(19, 2)
    Const issueNewPageRow =112 ' Indicates when a new page has been added (as an absolute position); ie. first detailed row on new page (after template)
    ' With 22 rows per page, page 1 holds text in B19 to B40 and the continuation marker lands in
    ' B41. On continuation pages the heading counts as one row, so 21 text rows follow it.
    Const actionRowsPerPage =22 ' Number of rows for an action with details
    ' This count includes blank separator rows and the continuation heading, not only text lines.
    Dim actionRowsPrinted = 0 ' Number of rows so far printed on current page
    ' The page count supplies StartNewPage's copy-name suffix, the position the copy is moved
    ' after, and the heading number.
    Dim actionPagesPrinted = 1 ' Number of action pages printed
    ' Starts as Nothing so the first row is always treated as a new issue.
    Dim lastIssueId As Integer? = Nothing
    If GeneralHelpers.IsNotEmpty(dtIssuesActions) Then
      For Each row1 As DataRow In dtIssuesActions.Rows
        Dim issueId = row1.Field(Of Integer?)(DAL.Silos.JobIssueAction_Details.Fields.ISSUEID)
        ' Comparing nullable integers gives Nothing when either side is Nothing, and If treats
        ' that as False. The first row, and any row with a null ISSUEID, therefore take the Else
        ' branch. Only consecutive rows with equal ids are merged, so the complaint is printed
        ' once per run of rows sharing the id.
        If issueId = lastIssueId Then
          ' Same issue, skip
        Else
          ' New issue, lets write that out too
          lastIssueId = row1.Field(Of Integer?)(DAL.Silos.JobIssueAction_Details.Fields.ISSUEID)
          ' VB string <> treats Nothing as "", so null and empty complaints are both skipped and
          ' no "1. " line is written.
          If row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.COMPLAINTTEXT) <> "" Then
            ' The page is checked before the separator row, so a separator never falls just past a
            ' full page.
            If actionRowsPrinted >= actionRowsPerPage Then ' We are at the end of a page, so lets set up a new one ready for our next action to go in
              StartNewPage(wkb, wks, rng, actionPagesPrinted, actionRowsPrinted)
            End If
            ' No separator is added at the top of a fresh first page, where the count is 0. After
            ' StartNewPage the count is 1, so a blank row follows the continuation heading.
            If actionRowsPrinted > 0 Then ' Half way down a page of action text, set up a blank row to seperate the actions
              rng = wks.Cells(rng.End.Row+1, 2) 'Move down 1 row
              actionRowsPrinted += 1 ' Increment the counter to take account of the blank row
            End If
            ' Complaint lines start with "1. " and action lines with "2. ". The CRLF pattern has
            ' no regex metacharacters, so Regex.Split cuts at each CRLF and leaves lone LFs inside
            ' lines. Text ending in CRLF yields a trailing empty line that still takes, and
            ' counts, a row.
            Dim str$ = "1. " & row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.COMPLAINTTEXT)
            Dim lines() As String = RegEx.Split(str, vbCrLf)
            ' Worked example on a fresh page: a 3-line complaint fills B19 to B21 (count 3). A
            ' 2-line action then fills B22 and B23 (count 5). The next issue's separator takes B24
            ' (count 6) and its text starts at B25.
            For Each line In lines
              If actionRowsPrinted >= actionRowsPerPage Then ' We are at the end of a page, so lets set up a new one ready for our next action to go in
                StartNewPage(wkb, wks, rng, actionPagesPrinted, actionRowsPrinted)
              End If
              ' The font is set cell by cell because each text row is styled as it is written.
              rng.Style.Font.Name = "Courier New"
              rng.Style.Font.Size = 9
              rng.Value = line
              rng = wks.Cells(rng.End.Row+1, 2) 'Move down 1 row
              actionRowsPrinted += 1 ' Increment the counter to take account of this row
            Next
          End If
        End If
        ' Action text is written for every row, including later rows of an issue whose complaint
        ' was printed only once.
        If row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.ACTIONTEXT) <> "" Then
          Dim str$ = "2. " & row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.ACTIONTEXT)
          Dim lines() As String = RegEx.Split(str, vbCrLf)
          For Each line In lines
            If actionRowsPrinted >= actionRowsPerPage Then ' We are at the end of a page, so lets set up a new one ready for our next action to go in
              StartNewPage(wkb, wks, rng, actionPagesPrinted, actionRowsPrinted)
            End If
            rng.Style.Font.Name = "Courier New"
            rng.Style.Font.Size = 9
            rng.Value = line
            rng = wks.Cells(rng.End.Row+1, 2) 'Move down 1 row
            actionRowsPrinted += 1 ' Increment the counter to take account of this row
          Next
        End If
        ' If the page is full, StartNewPage runs first. The cursor then always skips one row, so
        ' this text is preceded by a blank line even straight after a continuation heading (count
        ' 1 → 2).
        If row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.TOBECOMPLETEDTEXT) <> "" Then
          If actionRowsPrinted >= actionRowsPerPage Then StartNewPage(wkb, wks, rng, actionPagesPrinted, actionRowsPrinted) 'Only if getting adjacent to end of action page do we check to see if we are exactly at end
          rng = wks.Cells(rng.End.Row+1, 2) 'Move down 1 row
          actionRowsPrinted += 1 ' Increment the counter to take account of this row
          ' To-be-completed text reuses the "1. " prefix and the same line-splitting and paging
          ' rules as the complaint.
          Dim str$ = "1. " & row1.Field(Of String)(DAL.Silos.JobIssueAction_Details.Fields.TOBECOMPLETEDTEXT)
          Dim lines() As String = RegEx.Split(str, vbCrLf)
          For Each line In lines
            If actionRowsPrinted >= actionRowsPerPage Then ' We are at the end of a page, so lets set up a new one ready for our next action to go in
              StartNewPage(wkb, wks, rng, actionPagesPrinted, actionRowsPrinted)
            End If
            rng.Style.Font.Name = "Courier New"
            rng.Style.Font.Size = 9
            rng.Value = line
            rng = wks.Cells(rng.End.Row+1, 2) 'Move down 1 row
            actionRowsPrinted += 1 ' Increment the counter to take account of this row
          Next
        End If
      Next
    End If

    'NC Ancillary Diagnostics Support Report- This is what we interated from SB035
    wks = wkb.Worksheets(1)
    ' Operational and safety marks go to F45 and N45, and each is written only for True.
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHINEFULLYOPERATIONAL) Then
      rng = wks.Cells(45, 6) : rng.Value = "X"
    End If
    If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISSAFETYFUNCTIONSOPERATIONAL) Then
      rng = wks.Cells(45, 14) : rng.Value = "X"
    End If
    ' Engineer remarks go to B49.
    rng = wks.Cells(49, 2) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERREMARKS)
    Dim issueList$ = ""
    Dim dtIssueActionList = APSV.DataLayer.IssueAction_List.Get(True, Nothing, jobId).Data
    If GeneralHelpers.IsNotEmpty(dtIssueActionList) Then
      For Each drItem As DataRow In dtIssueActionList.Rows
        issueList &= drItem.Field(Of String)(DAL.Silos.IssueAction_List.Fields.ACTIONDETAILS) & vbCrLf & vbCrLf
      Next
    End If
    ' The issue list goes to N46, just below the safety mark in N45.
    rng = wks.Cells(46, 14) : rng.Value = issueList

    'Signature area
    rng = wks.Cells(67, 10) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells(67, 13) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")
    rng = wks.Cells(69, 10) : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells(69, 13) : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")

    ' Time sheet
    Dim dtData = APSV.DataLayer.Timesheet.Get(engineerUid, jobId, Nothing).Data
    If GeneralHelpers.IsNotEmpty(dtData) Then
      Dim tsDate As Date?
      For Each row1 As DataRow In dtData.Rows
        If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).HasValue Then
          If Not Object.Equals(tsDate, row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)) Then
            tsDate = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)
            ' Days map to rows 55 (Sunday) to 61 (Saturday), with the same columns as the
            ' installation report.
            Dim xlRow As Integer = 55+tsDate.Value.DayOfWeek
            wks.Cells(xlRow, 5).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).Value.ToString("dd/MM/yy")
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).HasValue Then wks.Cells(xlRow, 6).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).Value.ToString("HH\:mm")
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).HasValue Then wks.Cells(xlRow, 9).Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).Value.ToString("HH\:mm")
            wks.Cells(xlRow, 10).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.WORKHOURS)
            wks.Cells(xlRow, 11).Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.TRAVELHOURS)
            wks.Cells(xlRow, 10).Style.Numberformat.Format = "0.00"
            wks.Cells(xlRow, 11).Style.Numberformat.Format = "0.00"
          End If
        End If
      Next
    End If

    ' This is causing a weird issued where the page scaling is getting set to the print area page break after parent sheet created
    rng = wks.Cells(63, 6) : rng.Style.Font.Name = "Arial" : rng.Style.Font.Size = 10
    rng = wks.Cells(63, 9) : rng.Style.Font.Name = "Arial" : rng.Style.Font.Size = 10
    rng = wks.Cells(63, 10) : rng.Style.Font.Name = "Arial" : rng.Style.Font.Size = 10

    ' Lets re-order the sheets because they come out in reverse-ish
    Dim sheetCount = wkb.Worksheets.Count
    ' For each position i1, every later sheet whose upper-cased name sorts before the one at i1 is
    ' moved into i1. Position i1 therefore ends up holding the smallest remaining name, and the
    ' sheets finish in ascending order. With an original "R" and copies "R_Copy1" and "R_Copy2",
    ' the shorter "R" comes first and the copies follow it.
    For i1 = 1 To sheetCount
      For i2 = i1 To sheetCount
        ' This uses VB's string < operator on upper-cased names, so letter case does not affect
        ' the order.
        If wkb.Worksheets(i2).Name.ToUpper < wkb.Worksheets(i1).Name.ToUpper Then
          wkb.Worksheets.MoveBefore(i2, i1)
        End If
      Next
    Next


    wks = wkb.Worksheets(1)

  End Sub


  ''' <summary>
  ''' Writes a planned-maintenance service report using A1-style addresses. Most header cells carry
  ''' their own label text. The checklist section is filled only when the job record is read back as
  ''' a single row.
  ''' </summary>
  Public Sub CreatePmServiceReport(wkb As ExcelWorkbook, wks As ExcelWorksheet, row As DataRow, jobId As Integer?, engineerUid As Integer?)

    Dim rng As ExcelRange

    'Job Details Within Excel
    rng = wks.Cells("A9") : rng.Value = "Customer: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.CLIENTNAME)
    rng = wks.Cells("A10") : rng.Value = "Address: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS1)
    rng = wks.Cells("A11") : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS2)
    rng = wks.Cells("A12") : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MAINADDRESS3)
    rng = wks.Cells("A13") : rng.Value = "Contact: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells("J9") : rng.Value = "Machine Model: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINEMODELNAME)
    rng = wks.Cells("J10") : rng.Value = "Serial Number: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.SERIALNO)
    rng = wks.Cells("J11") : rng.Value = "Control: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.MACHINECONTROLSYSTEMNAME)
    rng = wks.Cells("J12") : rng.Value = "Engineer: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells("J13") : rng.Value = "Service Type: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.JOBTYPENAME)

    ' The job record is fetched again only to read ISNEWPMSERVICE. If IsSingleRow rejects it, the
    ' whole checklist is skipped, while the timesheet, status and signatures are still written.
    Dim dtJobPMService = APSV.DataLayer.Job.Get(jobId).Data
    Dim dtPMLists As DataTable
    If GeneralHelpers.IsSingleRow(dtJobPMService) Then
      ' The flag chooses how SetActions fills every checklist line: "X" marks from Boolean
      ' columns, or numeric action values keyed by action type.
      Dim NewPms As Boolean = dtJobPMService.Rows(0).Field(Of Boolean)(DAL.Silos.Job.Fields.ISNEWPMSERVICE)

      ' Each call fetches one checklist line by jobId and a pair of fixed numbers, then writes it
      ' on the row of the given cell. A start cell in column B fills the left block and one in
      ' column K fills the right block. The rows follow the template's layout and are not
      ' contiguous.
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 1, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B16")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 3, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B17")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 4, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B18")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 5, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B19")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 6, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B22")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 7, 1).Data
      SetActions(wks, dtPMLists, NewPms, "B23")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 8, 2).Data
      SetActions(wks, dtPMLists, NewPms, "B26")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 9, 2).Data
      SetActions(wks, dtPMLists, NewPms, "B27")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 10, 2).Data
      SetActions(wks, dtPMLists, NewPms, "B28")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 11, 3).Data
      SetActions(wks, dtPMLists, NewPms, "B31")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 12, 3).Data
      SetActions(wks, dtPMLists, NewPms, "B33")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 13, 4).Data
      SetActions(wks, dtPMLists, NewPms, "B36")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 14, 4).Data
      SetActions(wks, dtPMLists, NewPms, "B37")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 15, 4).Data
      SetActions(wks, dtPMLists, NewPms, "B38")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 16, 4).Data
      SetActions(wks, dtPMLists, NewPms, "B39")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 17, 4).Data
      SetActions(wks, dtPMLists, NewPms, "B40")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 18, 5).Data
      SetActions(wks, dtPMLists, NewPms, "K16")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 19, 5).Data
      SetActions(wks, dtPMLists, NewPms, "K17")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 20, 5).Data
      SetActions(wks, dtPMLists, NewPms, "K18")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 21, 5).Data
      SetActions(wks, dtPMLists, NewPms, "K20")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 36, 5).Data
      SetActions(wks, dtPMLists, NewPms, "K21")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 22, 6).Data
      SetActions(wks, dtPMLists, NewPms, "K24")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 23, 6).Data
      SetActions(wks, dtPMLists, NewPms, "K25")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 24, 6).Data
      SetActions(wks, dtPMLists, NewPms, "K26")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 25, 7).Data
      SetActions(wks, dtPMLists, NewPms, "K30")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 26, 7).Data
      SetActions(wks, dtPMLists, NewPms, "K31")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 27, 7).Data
      SetActions(wks, dtPMLists, NewPms, "K32")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 28, 7).Data
      SetActions(wks, dtPMLists, NewPms, "K34")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 29, 8).Data
      SetActions(wks, dtPMLists, NewPms, "K37")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 30, 8).Data
      SetActions(wks, dtPMLists, NewPms, "K38")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 31, 8).Data
      SetActions(wks, dtPMLists, NewPms, "K39")

      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 32, 9).Data
      SetActions(wks, dtPMLists, NewPms, "K43")
      dtPMLists = APSV.DataLayer.JobPMService_Details.Get(jobId, 33, 9).Data
      SetActions(wks, dtPMLists, NewPms, "K44")

    End If

    ' Time sheet
    Dim dtData = APSV.DataLayer.Timesheet.Get(engineerUid, jobId, Nothing).Data
    If GeneralHelpers.IsNotEmpty(dtData) Then
      Dim tsDate As Date?
      ' Entries are written in fetch order from row 51. There is no weekday mapping here, unlike
      ' the other reports.
      Dim xlRow As Integer = 51
      For Each row1 As DataRow In dtData.Rows
        If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).HasValue Then
          If Not Object.Equals(tsDate, row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)) Then
            tsDate = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE)
            rng = wks.Cells("A" & xlRow)
            ' "ddd" adds the abbreviated day name from the current culture in front of the date.
            rng.Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMESHEETDATE).Value.ToString("ddd dd/MM/yy")
            rng = wks.Cells("B" & xlRow)
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).HasValue Then rng.Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEIN).Value.ToString("HH\:mm")
            rng = wks.Cells("F" & xlRow)
            If row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).HasValue Then rng.Value = row1.Field(Of Date?)(DAL.Silos.Timesheet.Fields.TIMEOUT).Value.ToString("HH\:mm")
            rng = wks.Cells("J" & xlRow)
            ' Hours are written as numbers with no number format applied here.
            rng.Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.WORKHOURS)
            rng = wks.Cells("K" & xlRow)
            rng.Value = row1.Field(Of Decimal?)(DAL.Silos.Timesheet.Fields.TRAVELHOURS)
            ' After the third distinct date xlRow becomes 54, so only rows 51 to 53 are ever
            ' filled.
            xlRow += 1
            If xlRow > 53 Then
              Exit For
            End If
          End If
        End If
      Next
    End If

    ' Job Status
    rng = wks.Cells("A56") : rng.Value = "Status: " & row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.JOBSTATUSNAME)
    rng = wks.Cells("F56") : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISMACHINEFULLYOPERATIONAL) Then rng.Value = "X"
    rng = wks.Cells("F57") : If row.Field(Of Boolean)(DAL.Silos.Job_FullDetails.Fields.ISSAFETYFUNCTIONSOPERATIONAL) Then rng.Value = "X"

    ' Engineer remarks
    rng = wks.Cells("A59") : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERREMARKS)

    'Signature area
    rng = wks.Cells("J66") : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME)
    rng = wks.Cells("J68") : rng.Value = row.Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ACCEPTANCECUSTOMERCONTACTNAME)
    rng = wks.Cells("B69") : If row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).HasValue Then rng.Value = row.Field(Of Date?)(DAL.Silos.Job_FullDetails.Fields.REPORTISSUEDATE).Value.ToString("dd/MM/yy")
  End Sub

  ''' <summary>
  ''' Writes one checklist line across four cells on the start cell's row. Nothing is written unless
  ''' IsSingleRow accepts the table.
  ''' </summary>
  Private Sub SetActions(wks As ExcelWorksheet, jobPmsData As DataTable, isNewPms As Boolean, ByVal startCell As String)
    If GeneralHelpers.IsSingleRow(jobPmsData) Then
      Dim dr As DataRow = jobPmsData.Rows(0)
      Dim rng As ExcelRange

      rng = wks.Cells(startCell)
      ' For a single-cell address, rng.End is that cell, so these are the start cell's column and
      ' row. For example, "K16" gives column 11 and row 16.
      Dim startCol = rng.End.Column
      Dim row = rng.End.Row
      If isNewPms Then
        ' Field(Of Boolean) throws on DBNull, so in new-PMS mode the check, clean and replace
        ' columns must be non-null.
        If dr.Field(Of Boolean)(DAL.Silos.JobPMService_Details.Fields.ISCHECKADJUST) Then
          rng.Value = "X"
        End If
      Else
        ' Comparing a null type id with None gives Nothing, which If treats as False, so nothing
        ' is written. Otherwise the action value is written as a number, and a null value is
        ' assigned as Nothing.
        If dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.CHECKADJUSTACTIONTYPEID) <> DAL.Constants.Enums.PMActionType.None Then rng.Value = dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.CHECKACTIONVALUE)
      End If

      ' A start cell in column 2 selects the left-block columns D, F and H; any other start column
      ' selects M, O and Q.
      rng = wks.Cells((If(startCol = 2, "D", "M")) & CStr(row))
      If isNewPms Then
        If dr.Field(Of Boolean)(DAL.Silos.JobPMService_Details.Fields.ISCLEAN) Then
          rng.Value = "X"
        End If
      Else
        If dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.CLEANACTIONTYPEID) <> DAL.Constants.Enums.PMActionType.None Then rng.Value = dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.CLEANACTIONVALUE)
      End If

      ' The replace result goes in F, or in O for the right block, on the same row.
      rng = wks.Cells((If(startCol = 2, "F", "O")) & CStr(row))
      If isNewPms Then
        If dr.Field(Of Boolean)(DAL.Silos.JobPMService_Details.Fields.ISREPLACE) Then
          rng.Value = "X"
        End If
      Else
        If dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.REPLACEACTIONTYPEID) <> DAL.Constants.Enums.PMActionType.None Then rng.Value = dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.REPLACEACTIONVALUE)
      End If

      ' The further-action cell is H, or Q for the right block.
      rng = wks.Cells((If(startCol = 2, "H", "Q")) & CStr(row))
      ' Further action follows the type-id rule in both modes. It has no Boolean "X" form.
      If dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.FURTHERACTIONTYPEID) <> DAL.Constants.Enums.PMActionType.None Then rng.Value = dr.Field(Of Int32?)(DAL.Silos.JobPMService_Details.Fields.FURTHERACTIONVALUE)

      dr = Nothing

    End If
  End Sub

  ''' <summary>
  ''' Writes a continuation marker at the given cell, then builds the next page from a copy of
  ''' whatever sheet is first in the workbook. The copy is named after that sheet with "_Copy" and
  ''' the page count appended, goes after the last page, and its lower area and action column are
  ''' blanked. The sheet, cursor and counters are ByRef, so the caller writes on from the new page's
  ''' B20. The first continuation is headed "Continuation sheet 2"
  ''' because actionPagesPrinted starts at 1 and is incremented before the heading is written.
  ''' </summary>
  Private Sub StartNewPage(wkb As ExcelWorkbook, ByRef wks As ExcelWorksheet, ByRef rng As ExcelRange, ByRef actionPagesPrinted As Integer, ByRef actionRowsPrinted As Integer)
    ' The marker goes in the current cursor cell, which on a full page is B41, the row right after
    ' the last text row. The cursor is not advanced on the old page.
    rng.Style.Font.Name = "Courier New"
    rng.Style.Font.Size = 9
    rng.Style.Font.Italic = True
    rng.Value = "... continued overleaf ..."
    ' The copy duplicates everything currently on the first sheet, including its action rows and
    ' lower area, which is why both are blanked below. The suffix uses the page count before it is
    ' incremented.
    wks = wkb.Worksheets.Copy(wkb.Worksheets(1).Name, wkb.Worksheets(1).Name & "_Copy" & actionPagesPrinted)
    ' The copy is placed right after the sheet at position actionPagesPrinted, so with one source
    ' sheet each new page lands after the previous one.
    wkb.Worksheets.MoveAfter(wks.Name, wkb.Worksheets(actionPagesPrinted).Name)
    ' Lower-area values are written later only to the first sheet, so on continuation pages this
    ' range stays empty.
    rng = wks.Cells("A42:P71")
    rng.Value = Nothing
    actionPagesPrinted += 1
    ' B19:B41 covers the 22 text rows plus the marker row copied from the previous page.
    rng = wks.Cells("B19:B41")
    rng.Value = ""
    ' The italic heading occupies B19 and is counted as the page's first row.
    rng = wks.Cells(19, 2)
    rng.Style.Font.Italic = True
    rng.Value = "- Continuation sheet " & actionPagesPrinted & " -"
    ' The cursor moves to B20, and because wks and rng are ByRef the caller continues writing on
    ' the new sheet.
    rng = wks.Cells(rng.End.Row+1, 2)
    actionRowsPrinted = 1
  End Sub
  ''' <summary>
  ''' Builds a one-row A1-style range. For example, GetRange(7, 2, 4) returns "B7:D7".
  ''' </summary>
  Private Function GetRange(ByVal row As Integer, ByVal startColumn As Integer, ByVal endcolumn As Integer) As String
    Return GetColumnLetter(startColumn) & row.ToString() & ":" & GetColumnLetter(endcolumn) & row.ToString()
  End Function
  ''' <summary>
  ''' Maps columns 1 to 26 to a single letter. Any other value returns Nothing, which &amp; treats
  ''' as "", so GetRange(7, 27, 28) yields "7:7".
  ''' </summary>
  Private Function GetColumnLetter(ByVal column As Integer) As String
    Dim result As String
    Select Case column
      Case 1
        result = "A"
      Case 2
        result = "B"
      Case 3
        result = "C"
      Case 4
        result = "D"
      Case 5
        result = "E"
      Case 6
        result = "F"
      Case 7
        result = "G"
      Case 8
        result = "H"
      Case 9
        result = "I"
      Case 10
        result = "J"
      Case 11
        result = "K"
      Case 12
        result = "L"
      Case 13
        result = "M"
      Case 14
        result = "N"
      Case 15
        result = "O"
      Case 16
        result = "P"
      Case 17
        result = "Q"
      Case 18
        result = "R"
      Case 19
        result = "S"
      Case 20
        result = "T"
      Case 21
        result = "U"
      Case 22
        result = "V"
      Case 23
        result = "W"
      Case 24
        result = "X"
      Case 25
        result = "Y"
      Case 26
        result = "Z"
      Case Else
        result = Nothing
    End Select
    Return result
  End Function

End Module
End Namespace
