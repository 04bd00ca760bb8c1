' Custom handlers for the job details screen, each reading and writing the field set held in the
' configuration given to the constructor and returning a success, validation or error result.
' Post-initialisation sets captions by job type. A checkbox handler copies or clears machine
' parameters, and a warranty handler ticks a checkbox from dates. The report handler reads the
' configured output folder and the job's full details, then picks a template by job type. It has a
' helper fill a single protected worksheet, saves it as an xlsx file and opens it.
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers

Imports System

Imports OfficeOpenXml

Namespace Job.Details

  ''' <summary>
  ''' Every handler works through _cfg.Fields, so the constructor must have received a configuration
  ''' before any of them runs.
  ''' </summary>
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Template files are looked up in the ReportTemplates folder beside the executable. The report
    ''' names below become the prefix of the saved file name.
    ''' </summary>
    Public Const INSTALLATION_TEMPLATE_FILENAME As String = "Mirelia Installation Report.xltx"
    Public Const DEMONSTRATION_TEMPLATE_FILENAME As String = "Mirelia Demonstration Report.xltx"
    Public Const SERVICE_TEMPLATE_FILENAME As String = "Mirelia Service Report.xltx"
    Public Const PM_SERVICE_TEMPLATE_FILENAME As String = "MireLia PM Service Report.xltx"
    Public Const INSTALLATION_REPORT_FILENAME As String = "Mirelia_Installation_Report"
    Public Const DEMONSTRATION_REPORT_FILENAME As String = "Mirelia_Demonstration_Report"
    Public Const SERVICE_REPORT_FILENAME As String = "Mirelia_Service_Report"
    Public Const PM_SERVICE_REPORT_FILENAME As String = "Mirelia_PMService_Report"

    ''' <summary>
    ''' Holds the field set shared by all handlers and is assigned only in the constructor.
    ''' </summary>
    Private _cfg As Configuration

    'Called when a base class is used with a specific config.
    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function PostInitialise() As MIRELIA.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        'Modify certain UI Parameters based on job type selected
        Select Case .JobTypeID
          ' Job types 3 and 4 share one wording, 5 uses repair wording, and 1 and 2 use the
          ' default wording. Any other type ID leaves both captions as they were.
          Case 4, 3
            .IsSafetyFunctionsOperationalCheckBox_Label.Caption = "Safety Interlocks?"
            .IsCompleteCheckBox_Label.Caption = "Job Complete?"
          Case 5
            .IsSafetyFunctionsOperationalCheckBox_Label.Caption = "Safety Function Operational?"
            .IsCompleteCheckBox_Label.Caption = "Repair Complete?"
          Case 1, 2
            .IsSafetyFunctionsOperationalCheckBox_Label.Caption = "Safety Function Operational?"
            .IsCompleteCheckBox_Label.Caption = "Job Complete?"
        End Select
        ' restrict checkbox to Lathe Installation  nd Mechine Centre
        .MachineInstallationTypeID_Lathe = 1
        ' These two IDs are assigned on every call, whatever the job type.
        .MachineInstallationTypeID_MachiningCentre = 2
      End With

      Return New MIRELIA.Common.Structures.CustomMethodSuccess
    End Function

    Friend Function IsSoftwareUpgradeCheckBox_ToggleStateChanged(sender As Object, e As EventArgs) As MIRELIA.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        ' Ticking copies each stored machine value into its editable text box, overwriting
        ' whatever was typed there.
        If .IsSoftwareUpgradeCheckBox.IsChecked Then
          .NCModelTextBox.Value = .MachineNCModel
          .NCSerialNoTextBox.Value = .MachineNCSerialNo
          .NCControlUnitTextBox.Value = .MachineNCControlUnit
          .OEMNoTextBox.Value = .MachineOEMNo
          .COANoTextBox.Value = .MachineCOANo
          .MainASoftwareTextBox.Value = .MachineMainASoftware
          .MainBSoftwareTextBox.Value = .MachineMainBSoftware
          .LadderTextBox.Value = .MachineLadder
        Else
          ' Unticking asks before discarding anything. Answering Yes sets all eight text boxes to
          ' Nothing.
          If MessageBoxHelper.ShowYesNo("This action will revert any Machine Parameters entered for this Service Call. Are you sure you want to continue?", False) = System.Windows.Forms.DialogResult.Yes Then
            .NCModelTextBox.Value = Nothing
            .NCSerialNoTextBox.Value = Nothing
            .NCControlUnitTextBox.Value = Nothing
            .OEMNoTextBox.Value = Nothing
            .COANoTextBox.Value = Nothing
            .MainASoftwareTextBox.Value = Nothing
            .MainBSoftwareTextBox.Value = Nothing
            .LadderTextBox.Value = Nothing
          Else
            ' Answering No restores the tick, so the checkbox stays consistent with the parameters
            ' still shown.
            .IsSoftwareUpgradeCheckBox.IsChecked = True
          End If
        End If
      End With

      Return New MIRELIA.Common.Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Reads the configuration row first, then the job's full details, and stops at the first
    ''' failure. A failed read gives an error result, a read that is not exactly one row gives a
    ''' single-row error, and a missing report folder gives a validation message naming it.
    ''' </summary>
    Friend Function OpenServiceIssueReport(sender As Object, e As EventArgs) As MIRELIA.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        Dim templateFilename As String
        Dim reportFilename As String

        Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.Config.Get(Nothing)
        If Not cacheItem.Success Then
          Return New MIRELIA.Common.Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Custom\Job.Details\CustomMethods.vb", "OpenServiceIssueReport")
        ElseIf Not cacheItem.IsSingleRow Then
          Return New MIRELIA.Common.Structures.CustomMethodSingleRowDataError(cacheItem, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Custom\Job.Details\CustomMethods.vb", "OpenServiceIssueReport")
        Else
          ' Templates sit under Main\Custom\ReportTemplates in the executable's directory, so they
          ' move with the installation rather than with the configured report folder.
          Dim templateFolder As String = String.Format("{0}\Main\Custom\ReportTemplates", IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath))
          Dim reportFolder As String = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTFILEFOLDER)
          If Not IO.Directory.Exists(reportFolder) Then
            Return New MIRELIA.Common.Structures.CustomMethodValidation(String.Format("The configured Report File Folder '{0}' does not exist.", reportFolder))
          End If

          ' This reuses cacheItem, so from here on it holds the job row, which both the file name
          ' and the report helpers read.
          cacheItem = APSV.DataLayer.Job_FullDetails.Get(.EngineerUID, .JobID)
          If Not cacheItem.Success Then
            Return New MIRELIA.Common.Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Custom\Job.Details\CustomMethods.vb", "OpenServiceIssueReport")
          ElseIf Not cacheItem.IsSingleRow Then
            Return New MIRELIA.Common.Structures.CustomMethodSingleRowDataError(cacheItem, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Custom\Job.Details\CustomMethods.vb", "OpenServiceIssueReport")
          Else
            ' Despite the variable name, this is the job's nullable type ID read from the job row.
            Dim _installationTypeID As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Job_FullDetails.Fields.JOBTYPEID)

            ' Type ID 1 chooses installation, 2 demonstration, 3 and 4 the PM service template,
            ' and 5 the service template. The same mapping picks the helper below.
            Select Case _installationTypeID
              Case 1
                templateFilename = INSTALLATION_TEMPLATE_FILENAME
                reportFilename = INSTALLATION_REPORT_FILENAME
              Case 2
                templateFilename = DEMONSTRATION_TEMPLATE_FILENAME
                reportFilename = DEMONSTRATION_REPORT_FILENAME
              Case 3, 4
                templateFilename = PM_SERVICE_TEMPLATE_FILENAME
                reportFilename = PM_SERVICE_REPORT_FILENAME
              Case 5
                templateFilename = SERVICE_TEMPLATE_FILENAME
                reportFilename = SERVICE_REPORT_FILENAME
            End Select

            ' Spaces in the engineer name become underscores. For example, folder D:\Reports, a
            ' service job J100 and engineer "A B" give
            ' D:\Reports\Mirelia_Service_Report_J100_A_B.xlsx.
            Dim reportPath As String = String.Format("{0}\{1}_{2}", reportFolder,
                                                                    reportFilename,
                                                                    cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Job_FullDetails.Fields.FULLJOBNUMBER)) _
                                     + String.Format("_{0}.xlsx",
                                                     cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Job_FullDetails.Fields.ENGINEERUSERDISPLAYNAME).Replace(" ", "_"))

            Try

              ' Creates a new package at the report path based on the template file, so saving
              ' writes to the report path and not to the template.
              Using xp = New ExcelPackage(New IO.FileInfo(reportPath), New IO.FileInfo(templateFolder + "\" + templateFilename))

                ' Guarantees exactly one worksheet: it adds one if the template had none, then
                ' deletes the last sheet until only one remains.
                If xp.Workbook.Worksheets.Count = 0 Then xp.Workbook.Worksheets.Add("Sheet 1")
                While xp.Workbook.Worksheets.Count > 1
                  xp.Workbook.Worksheets.Delete(xp.Workbook.Worksheets.Last)
                End While

                Dim sheet As ExcelWorksheet = xp.Workbook.Worksheets(1)
                ' Types 3, 4 and 5 also receive the workbook, unlike installation and
                ' demonstration, which get only the sheet and the row.
                Select Case _installationTypeID

                  Case 1 'Installation report
                    Common.Helpers.CustomJobHelper.CreateInstallationReport(sheet, cacheItem.Data.Rows(0), .JobID, .EngineerUID)
                  Case 2
                    Common.Helpers.CustomJobHelper.CreateDemonstrationReport(sheet, cacheItem.Data.Rows(0), .JobID, .EngineerUID)
                  Case 3, 4
                    Common.Helpers.CustomJobHelper.CreatePmServiceReport(xp.Workbook, sheet, cacheItem.Data.Rows(0), .JobID, .EngineerUID)
                  Case 5
                    Common.Helpers.CustomJobHelper.CreateServiceReport(xp.Workbook, sheet, cacheItem.Data.Rows(0), .JobID, .EngineerUID)

                End Select

                ' Protection and compression are applied after the helper has filled the sheet and
                ' before saving.
                sheet.Protection.IsProtected = True
                xp.Compression = OfficeOpenXml.CompressionLevel.BestSpeed
                xp.Save()
              End Using
              ' The viewer is called after the Using block has saved and disposed the package.
              MainFormHelpers.ViewItem(reportPath)
            Catch ex As Exception
              ' Any exception from building, saving or opening the report is returned as an error
              ' carrying only its message.
              Return New MIRELIA.Common.Structures.CustomMethodError(ex.Message)
            End Try

            Return New MIRELIA.Common.Structures.CustomMethodSuccess

          End If

        End If
      End With

    End Function

    ''' <summary>
    ''' Update the IsWarranty CheckBox based on the
    ''' JobDate (must exist within a Warranty Period).
    ''' </summary>
    Friend Function UpdateIsWarranty(sender As Object, e As EventArgs) As MIRELIA.Common.Structures.ICustomMethodResult
      ' Only acts when the job date and both warranty dates are present. If any of them is
      ' Nothing, the checkbox keeps its current state.
      With _cfg.Fields
        If .JobDateDatePicker.Value IsNot Nothing _
        AndAlso .WarrantyStartDate IsNot Nothing _
        AndAlso .WarrantyEndDate IsNot Nothing Then
          ' Both bounds are inclusive: a job dated on the warranty end date counts as within
          ' warranty, and one dated a day later clears the tick.
          If .JobDateDatePicker.Value >= .WarrantyStartDate _
          AndAlso .JobDateDatePicker.Value <= .WarrantyEndDate Then
            .IsWarrantyCheckBox.IsChecked = True
          Else
            .IsWarrantyCheckBox.IsChecked = False
          End If
        End If
      End With

      Return New MIRELIA.Common.Structures.CustomMethodSuccess()
    End Function

  End Class

End Namespace
