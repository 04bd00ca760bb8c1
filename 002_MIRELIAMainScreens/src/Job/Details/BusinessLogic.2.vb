' Sets column permissions for the Job details screen's grids from the current screen state. It
' also handles grid edits by revalidating the changed row and refreshing the permissions of the
' section that holds the grid. Each RefreshState_ method runs the same three phases in order:
' reset every affected permission, assign StatePermissionType from flags returned by GetState,
' then call ApplyPermissionType on each column. Exceptions never leave a refresh method; they are
' recorded on _cfg through SetAbortAndClose and then passed to the main form. The
' CellEditorInitialised handlers copy the screen's JobID onto rows whose ID column and JobID are
' both still empty.
Namespace Job.Details

   Partial Public Class BusinessLogic


#Region "DataControlPermission refresh methods"

#Region "Screen level DataControls"

      ''' <summary>
      ''' Decides which of two alternative column sets the PM service grid shows. With
      ''' IsNewPmService the three ...ActionTypeID columns are hidden and the IsCheckAdjust, IsClean
      ''' and IsReplace flags stay visible; with IsNotNewPMService the flags are hidden instead.
      ''' FurtherActionTypeID is never hidden here and only becomes ReadOnly when ClosedOrComplete.
      ''' </summary>
      Public Sub RefreshState_JobPmServiceGrid()

         Try

            Dim fld = _cfg.Fields
            ' GetState is called once, and every rule below reads that one returned object.
            Dim scrState = GetState()

            ' Every permission is reset before any rule runs. The rules below only ever assign
            ' values and never clear them, so without the reset a Hidden or ReadOnly type from an
            ' earlier refresh could survive a change of state.
            fld.JobPmServiceGrid.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.CheckAdjustActionTypeID.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.IsCheckAdjust.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.CleanActionTypeID.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.IsClean.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.ReplaceActionTypeID.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.IsReplace.ControlPermissions.ResetState()
            Fields.JobPmServiceGrid_Columns.FurtherActionTypeID.ControlPermissions.ResetState()

            ' The ReadOnly rules run before the Hidden rules, so the later Hidden assignment wins
            ' for a column that matches both. For example, a closed job with a new PM service gets
            ' CheckAdjustActionTypeID Hidden, not ReadOnly.
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.CheckAdjustActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.IsCheckAdjust.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.CleanActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.IsClean.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.ReplaceActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.IsReplace.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.ClosedOrComplete Then Fields.JobPmServiceGrid_Columns.FurtherActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.IsNewPmService Then Fields.JobPmServiceGrid_Columns.CheckAdjustActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If scrState.IsNewPmService Then Fields.JobPmServiceGrid_Columns.CleanActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If scrState.IsNewPmService Then Fields.JobPmServiceGrid_Columns.ReplaceActionTypeID.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            ' The mirror case: a closed job whose service is flagged IsNotNewPMService ends with
            ' IsClean Hidden and CleanActionTypeID ReadOnly.
            If scrState.IsNotNewPMService Then Fields.JobPmServiceGrid_Columns.IsCheckAdjust.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If scrState.IsNotNewPMService Then Fields.JobPmServiceGrid_Columns.IsClean.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If scrState.IsNotNewPMService Then Fields.JobPmServiceGrid_Columns.IsReplace.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            ' Apply is called once per column, after all rules have run, so only the final type
            ' reaches each control.
            Fields.JobPmServiceGrid_Columns.CheckAdjustActionTypeID.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.IsCheckAdjust.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.CleanActionTypeID.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.IsClean.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.ReplaceActionTypeID.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.IsReplace.ControlPermissions.ApplyPermissionType()
            Fields.JobPmServiceGrid_Columns.FurtherActionTypeID.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            ' A ScreenDataException brings its own error type, parameter text and user-facing
            ' message, and these are passed through unchanged. The third argument, which the
            ' generic handler below fills with the exception, is Nothing here.
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            ' Any other exception is classed as ScreenUnhandledException with no message of its
            ' own, and the exception object is kept.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            ' The Finally tests the shared _cfg flag rather than which Catch ran. It therefore
            ' escalates to MainForm.ScreenCriticalError whenever _cfg is in the abort state at the
            ' end, including when the flag was already set before this method began.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Only IsChecked is governed here: it becomes ReadOnly when ClosedOrComplete and otherwise
      ''' stays as the reset left it.
      ''' </summary>
      Public Sub RefreshState_JobCheckList_ItemsCheckedGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.JobCheckList_ItemsCheckedGrid.ControlPermissions.ResetState()
            Fields.JobCheckList_ItemsCheckedGrid_Columns.IsChecked.ControlPermissions.ResetState()

            If scrState.ClosedOrComplete Then Fields.JobCheckList_ItemsCheckedGrid_Columns.IsChecked.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Fields.JobCheckList_ItemsCheckedGrid_Columns.IsChecked.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Locks the lathe installation value column once the job is ClosedOrComplete, following the
      ''' same reset, rule, apply sequence.
      ''' </summary>
      Public Sub RefreshState_MachineInstallation_LatheGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.MachineInstallation_LatheGrid.ControlPermissions.ResetState()
            Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationValue.ControlPermissions.ResetState()

            If scrState.ClosedOrComplete Then Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationValue.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Fields.MachineInstallation_LatheGrid_Columns.MachineInstallationValue.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Same single rule as the lathe grid, applied to the machining centre grid's
      ''' MachineInstallationValue column.
      ''' </summary>
      Public Sub RefreshState_MachineInstallation_MachiningCentreGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.MachineInstallation_MachiningCentreGrid.ControlPermissions.ResetState()
            Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationValue.ControlPermissions.ResetState()

            If scrState.ClosedOrComplete Then Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationValue.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Fields.MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationValue.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Keyed on JobStatusID_Closed, not ClosedOrComplete. When it is set, the name column becomes
      ''' ReadOnly and the delete button column is hidden.
      ''' </summary>
      Public Sub RefreshState_AdditionalDemoItemGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.AdditionalDemoItemGrid.ControlPermissions.ResetState()
            Fields.AdditionalDemoItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()
            Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemName.ControlPermissions.ResetState()

            ' The grid-level permission is also assigned ReadOnly when closed, alongside its
            ' columns.
            If scrState.JobStatusID_Closed Then fld.AdditionalDemoItemGrid.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.JobStatusID_Closed Then Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemName.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ' Delete is hidden rather than made ReadOnly, so the button disappears entirely for a
            ' closed job instead of showing as disabled.
            If scrState.JobStatusID_Closed Then Fields.AdditionalDemoItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Fields.AdditionalDemoItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
            Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemName.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Follows the same closed-job rule as the additional demo item grid: IsChecked becomes
      ''' ReadOnly, the delete column is hidden and the grid-level permission is marked ReadOnly.
      ''' </summary>
      Public Sub RefreshState_JobCheckList_ItemsDemonstratedGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.JobCheckList_ItemsDemonstratedGrid.ControlPermissions.ResetState()
            Fields.JobCheckList_ItemsDemonstratedGrid_Columns.DeleteButton.ControlPermissions.ResetState()
            Fields.JobCheckList_ItemsDemonstratedGrid_Columns.IsChecked.ControlPermissions.ResetState()

            If scrState.JobStatusID_Closed Then fld.JobCheckList_ItemsDemonstratedGrid.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.JobStatusID_Closed Then Fields.JobCheckList_ItemsDemonstratedGrid_Columns.IsChecked.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.JobStatusID_Closed Then Fields.JobCheckList_ItemsDemonstratedGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Fields.JobCheckList_ItemsDemonstratedGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
            Fields.JobCheckList_ItemsDemonstratedGrid_Columns.IsChecked.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' Operators follow the same closed-job rule: OperatorName becomes ReadOnly, DeleteButton is
      ''' hidden and the grid-level permission is marked ReadOnly.
      ''' </summary>
      Public Sub RefreshState_JobOperatorGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.JobOperatorGrid.ControlPermissions.ResetState()
            Fields.JobOperatorGrid_Columns.DeleteButton.ControlPermissions.ResetState()
            Fields.JobOperatorGrid_Columns.OperatorName.ControlPermissions.ResetState()

            If scrState.JobStatusID_Closed Then fld.JobOperatorGrid.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.JobStatusID_Closed Then Fields.JobOperatorGrid_Columns.OperatorName.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            If scrState.JobStatusID_Closed Then Fields.JobOperatorGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Fields.JobOperatorGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
            Fields.JobOperatorGrid_Columns.OperatorName.ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub

      ''' <summary>
      ''' For a closed job, this hides the edit button column and the first entry of the row
      ''' drop-down menu. Any other menu entries are not touched by this method.
      ''' </summary>
      Public Sub RefreshState_MachineIssueGrid()

         Try

            Dim fld = _cfg.Fields
            Dim scrState = GetState()

            fld.MachineIssueGrid.ControlPermissions.ResetState()
            Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.ResetState()
            ' Index 0 assumes the drop-down has at least one item. An out-of-range index would
            ' throw, which the generic Catch turns into a screen abort.
            Fields.MachineIssueGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.ResetState()

            If scrState.JobStatusID_Closed Then Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If scrState.JobStatusID_Closed Then Fields.MachineIssueGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.ApplyPermissionType()
            Fields.MachineIssueGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.ApplyPermissionType()

            fld = Nothing

         Catch ex2 As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage)

         Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

         Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try

      End Sub


#End Region

#End Region


      ''' <summary>
      ''' Each GridChanged handler writes the row's validity into its COLUMN_ISVALID cell before
      ''' refreshing permissions, so the refresh runs after the row is marked. When row is Nothing,
      ''' validation is skipped but the refresh still runs.
      ''' </summary>
      Public Sub TimesheetSummaryGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISVALID) = TimesheetSummaryGrid_RowIsValid(row)

         ' The interaction type Grid and the grid's Name tell the section refresh which control
         ' triggered it.
         Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.TimesheetSummaryGrid.Name)

      End Sub

      ''' <summary>
      ''' PM service edits are routed to the JobPmService_ section refresh.
      ''' </summary>
      Public Sub JobPmServiceGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.JobPmServiceGrid_Columns.COLUMN_ISVALID) = JobPmServiceGrid_RowIsValid(row)

         JobPmService_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.JobPmServiceGrid.Name)

      End Sub
      ''' <summary>
      ''' The three installation grids share Installation_RefreshControlPermissions; each one passes
      ''' its own grid name so the source can be told apart.
      ''' </summary>
      Public Sub JobCheckList_ItemsCheckedGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISVALID) = JobCheckList_ItemsCheckedGrid_RowIsValid(row)

         Installation_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.JobCheckList_ItemsCheckedGrid.Name)

      End Sub

      ''' <summary>
      ''' Lathe rows are validated with the lathe-specific RowIsValid before the shared installation
      ''' refresh.
      ''' </summary>
      Public Sub MachineInstallation_LatheGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ISVALID) = MachineInstallation_LatheGrid_RowIsValid(row)

         Installation_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.MachineInstallation_LatheGrid.Name)

      End Sub
      ''' <summary>
      ''' Machining centre rows are validated with their own RowIsValid before the shared
      ''' installation refresh.
      ''' </summary>
      Public Sub MachineInstallation_MachiningCentreGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISVALID) = MachineInstallation_MachiningCentreGrid_RowIsValid(row)

         Installation_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.MachineInstallation_MachiningCentreGrid.Name)

      End Sub
      ''' <summary>
      ''' The additional demo item, items demonstrated and operator grids all refresh through
      ''' Demonstration_RefreshControlPermissions.
      ''' </summary>
      Public Sub AdditionalDemoItemGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISVALID) = AdditionalDemoItemGrid_RowIsValid(row)

         Demonstration_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.AdditionalDemoItemGrid.Name)

      End Sub
      ''' <summary>
      ''' Demonstrated items are validated with their own RowIsValid before the shared demonstration
      ''' refresh.
      ''' </summary>
      Public Sub JobCheckList_ItemsDemonstratedGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISVALID) = JobCheckList_ItemsDemonstratedGrid_RowIsValid(row)

         Demonstration_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.Name)

      End Sub
      ''' <summary>
      ''' Operator rows are validated with JobOperatorGrid_RowIsValid before the shared
      ''' demonstration refresh.
      ''' </summary>
      Public Sub JobOperatorGrid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

         If row IsNot Nothing Then row.Value(Fields.JobOperatorGrid_Columns.COLUMN_ISVALID) = JobOperatorGrid_RowIsValid(row)

         Demonstration_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.JobOperatorGrid.Name)

      End Sub
      ''' <summary>
      ''' Runs when a cell editor opens on the additional demo item grid and expects a non-Nothing
      ''' row, since row is read without a check.
      ''' </summary>
      Public Sub AdditionalDemoItemGrid_CellEditorInitialised(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
         Dim fld = _cfg.Fields

         ' JobID is filled only for a row with no AdditionalDemoItemID. A row that already has an
         ' ID is left alone.
         If row.Value(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID) Is Nothing Then
            ' An existing JobID is never overwritten; the screen's fld.JobID is copied only into
            ' an empty cell.
            If row.Value(Fields.AdditionalDemoItemGrid_Columns.JobID) Is Nothing Then row.Value(Fields.AdditionalDemoItemGrid_Columns.JobID) = fld.JobID
         End If

         fld = Nothing
      End Sub
      ''' <summary>
      ''' Same stamping as the demo item grid, but the gate is OperatorID. JobID is copied only
      ''' while the row has no operator and no JobID, and an existing JobID is kept.
      ''' </summary>
      Public Sub JobOperatorGrid_CellEditorInitialised(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
         Dim fld = _cfg.Fields

         If row.Value(Fields.JobOperatorGrid_Columns.OperatorID) Is Nothing Then
            If row.Value(Fields.JobOperatorGrid_Columns.JobID) Is Nothing Then row.Value(Fields.JobOperatorGrid_Columns.JobID) = fld.JobID
         End If

         fld = Nothing
      End Sub

   End Class

End Namespace
