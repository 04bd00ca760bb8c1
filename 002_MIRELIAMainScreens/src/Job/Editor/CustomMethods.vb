' Supplies editor hooks for a job form, reading and writing its fields through the Configuration
' given at construction. After a successful tab save, Main_PostSave runs a checklist update or a
' PM action update depending on the selected job type value, returning an error at the first
' failed procedure. UpdateDependantFields reloads warranty dates when the machine changes, then
' sets the warranty flag from the job date.
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers.APSV
Imports MIRELIA.Common.Structures

Namespace Job.Editor
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    ''' <summary>
    ''' Initializes a new instance of Custom Methods.
    ''' </summary>
    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function Main_PostSave(sender As Object, e As EventArgs, _
                                  isTabSuccess As Boolean) As ICustomMethodResult
      Dim fields As Fields = _cfg.Fields

      ''Exit if the tab failed to save
      If Not isTabSuccess Then Return New MIRELIA.Common.Structures.CustomMethodCancel

      ' With no job type selected both comparisons give Nothing, which the If treats as false.
      Dim IsInstallation As Boolean? = fields.JobTypeIDComboBox.SelectedValue = 1
      Dim IsDemonstration As Boolean? = fields.JobTypeIDComboBox.SelectedValue = 2
      If IsInstallation OrElse IsDemonstration Then

        Dim JobChecklistUpdate As Framework.ProcResult = Common.Helpers.APSV.DataLayer.JobChecklist_Update.Execute(fields.JobID)

        If Not JobChecklistUpdate.Success Then Return New CustomMethodError(JobChecklistUpdate)

      End If

      ' A single value cannot match both value sets, so at most one of the two updates runs per
      ' save.
      If fields.JobTypeIDComboBox.SelectedValue = 3 OrElse fields.JobTypeIDComboBox.SelectedValue = 4 Then

        Dim pmActionUpdateResult As Framework.ProcResult = Common.Helpers.APSV.DataLayer.PMAction_Update.Execute(1, 1, _
                                                                                  1, False, False, False, fields.JobID, , , 1)

        If Not pmActionUpdateResult.Success Then Return New CustomMethodError(pmActionUpdateResult)

      End If

      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Any sender other than the machine combo skips the reload but still recomputes the warranty
    ''' flag from the current dates.
    ''' </summary>
    Friend Function UpdateDependantFields(sender As Object, Optional e As EventArgs = Nothing) As ICustomMethodResult
      Dim fields As Fields = _cfg.Fields

      If sender Is fields.MachineIDComboBox Then

        If fields.MachineIDComboBox.SelectedValue.HasValue Then

          Dim result As Framework.CacheItem = Common.Helpers.APSV.DataLayer.Machine.Get(fields.MachineIDComboBox.SelectedValue)
          If Not result.Success Then Return New CustomMethodError(result)
          ' Reading Rows(0) below relies on exactly one row being returned.
          If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)

          fields.WarrantyStartDate = result.Data.Rows(0).Field(Of Date?)(MIRELIA.Common.DAL.Silos.Machine.Fields.WARRANTYSTARTDATE)
          fields.WarrantyEndDate = result.Data.Rows(0).Field(Of Date?)(MIRELIA.Common.DAL.Silos.Machine.Fields.WARRANTYENDDATE)

        Else

          fields.WarrantyStartDate = Nothing
          fields.WarrantyEndDate = Nothing
        End If

      End If

      ' If any date is missing, IsWarranty keeps its previous value, so clearing the machine
      ' leaves the old flag.
      If fields.JobDateDatePicker.Value IsNot Nothing AndAlso fields.WarrantyStartDate IsNot Nothing AndAlso fields.WarrantyEndDate IsNot Nothing Then
        ' Both bounds are inclusive, so a job date equal to the warranty end date still counts as
        ' warranty.
        If fields.JobDateDatePicker.Value >= fields.WarrantyStartDate AndAlso _
            fields.JobDateDatePicker.Value <= fields.WarrantyEndDate Then

          fields.IsWarranty = True
        Else

          fields.IsWarranty = False
        End If

      End If

      Return New CustomMethodSuccess
    End Function

  End Class
End Namespace
