' Handles the user actions in the part picker dialog. It reruns the grid search when the search
' text or filters change, turns a chosen grid row into the selected part ID and name, and closes
' the dialog with OK or Cancel. Each handler reads and writes the Fields state held by the shared
' Configuration and ends the dialog by setting DialogForm.DialogResult. Handlers with a Try block
' record errors through SetAbortAndClose and pass the screen to MainForm.ScreenCriticalError in
' Finally.
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures


Namespace Part.Selector
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

#Region "Constructors"
  Public Sub New(config As Configuration)
    MyBase.New()
    _cfg = config
  End Sub

#End Region

#Region "Methods and Properties"
#Region "Methods"

  ''' <summary>
  ''' This handler runs both when the box is validated and when Enter is pressed. It clears the part
  ''' and reloads the grid only if the search text or the filters differ from the last run, so an
  ''' unchanged box causes no query. ResetPrevText runs after the reload, which makes the current
  ''' text the baseline for the next comparison.
  ''' </summary>
  Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
          ' PartID is cleared because Refresh_Grid passes PartID into the search. A stale ID would
          ' otherwise narrow the new results to the old part.
          .PartID = Nothing
          _cfg.DataBinder.Refresh_Grid()
          .SearchTextBox.ResetPrevText()
        End If
      End With

    Catch dex As ScreenDataException
      _cfg.SetAbortAndClose(dex.ErrorType, dex.Message, , dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      ' The check sits in Finally so that both catch paths end in the same critical-error
      ' handling.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#Region "Grid Events"
  ''' <summary>
  ''' Only the select button is handled, and other button names fall through untouched. PartID and
  ''' PartNameAndCode are copied into Fields before DialogResult is set to OK, so a caller that
  ''' reads Fields after the dialog closes sees the chosen part.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
    Try
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_SELECTBUTTON"
            .PartID = CType(row.Value(Fields.Grid_Columns.PartID), Integer?)
            .PartNameAndCode = CStr(row.Value(Fields.Grid_Columns.PartNameAndCode))
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End Select
      End With

    Catch dex As ScreenDataException
      _cfg.SetAbortAndClose(dex.ErrorType, dex.Message, , dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region "Buttons"
#Region "Clear"
  ''' <summary>
  ''' Clear also ends with OK, but with both values set to Nothing. The caller therefore gets a
  ''' confirmed empty selection, not a cancel.
  ''' </summary>
  Public Sub ClearButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      .PartID = Nothing
      .PartNameAndCode = Nothing
      _cfg.DialogForm.DialogResult = DialogResult.OK
    End With
  End Sub

#End Region

#Region "Save"
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    _cfg.DialogForm.DialogResult = DialogResult.OK
  End Sub

#End Region

#Region "Cancel"
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    _cfg.DialogForm.DialogResult = DialogResult.Cancel
  End Sub

#End Region

#End Region

  ''' <summary>
  ''' A double-click acts as the select button when that button is Enabled. It also acts when the
  ''' button is ReadOnly, is not a data action and is not modal. In every other case the
  ''' double-click is ignored.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
         (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
         Fields.Grid_Columns.SelectButton.IsDataAction = False AndAlso
         Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal = False) Then
        Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
      End If
    End With
  End Sub

  ''' <summary>
  ''' F4 highlights the clear button and F11 highlights the cancel button. All other keys are
  ''' ignored.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    With _cfg
      If e.KeyCode = Keys.F4 Then
        _cfg.Fields.MainClearButton.Highlight()

      ElseIf e.KeyCode = Keys.F11 Then
        _cfg.Fields.MainCancelButton.Highlight()

      End If
    End With
  End Sub
#End Region
#End Region
End Class
End Namespace
