' Screen logic for a grid of contact log entries, driven by a Configuration object that exposes
' the screen's fields, data binder, business logic and abort state. Changes to the list follow one
' route: a handler clears Grid_DATA.CacheItem, sets IsFilterButtonClicked and calls _cfg.Refresh,
' and RefreshGrids_GridTab reloads the grid through the DataBinder when the screen is
' uninitialised, the grid dirty or Grid_DATA invalid. Dialog handlers call FilterButton_Click to
' re-read the list after an edit. KeyDown, the filter combo handler and RefreshState send failures
' to SetAbortAndClose and then to ScreenCriticalError in their Finally block.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Action.List
    ''' <summary>
    ''' Handles the events of the Internal Tasks list: filtering, adding a client's or a supplier's
    ''' contact log entry, editing an entry, opening its client or supplier, keyboard shortcuts.
    ''' </summary>
    Public Class BusinessLogic

#Region " Memeber Variables "
        ''' <summary>
        ''' Screen configuration given at construction, used for fields, data binding, refresh and
        ''' the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Screen Events -All screen events are funneled from ScreenWindow for centralized SecuriteModel checking "
        Public Sub ADDCONTACTLOG_CLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' The client is chosen first; Clear or Cancel on the selector adds nothing.
                Dim selected As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Client.Selector.Configuration), New MIRELIA.Main.Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})
                ' The selector's Fields are cast to read ClientID whatever the dialog result; the
                ' next line decides whether to go on.
                Dim clientID As Integer? = CType(selected.Fields, MIRELIA.Main.Screens.Client.Selector.Fields).ClientID
                If selected.Result = DialogResult.Cancel OrElse clientID Is Nothing Then Exit Sub
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Client.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Client.Editor.SpawnParameters With {.ClientID = clientID})
                ' The list is re-read when the editor closes with anything but Cancel, and also on
                ' Cancel when HasRowVersionValidation is set.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then FilterButton_Click(sender, e)
            End With
        End Sub

        ''' <summary>
        ''' Same flow as the client handler: supplier selector, then the supplier contact log editor
        ''' with the chosen SupplierID, then a filter rerun.
        ''' </summary>
        Public Sub ADDCONTACTLOG_SUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' The supplier is chosen first; Clear or Cancel on the selector adds nothing.
                Dim selected As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Supplier.Selector.Configuration), New MIRELIA.Main.Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
                Dim supplierID As Integer? = CType(selected.Fields, MIRELIA.Main.Screens.Supplier.Selector.Fields).SupplierID
                If selected.Result = DialogResult.Cancel OrElse supplierID Is Nothing Then Exit Sub
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters With {.SupplierID = supplierID})
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then FilterButton_Click(sender, e)
            End With
        End Sub

        ''' <summary>
        ''' F11 and Alt+C return with no action; F4 highlights a filter panel button; Alt+F and
        ''' Alt+L run the filter and clear handlers.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' When the expanded filter panel's column has width 0 the expand button is
                        ' highlighted, otherwise the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.F Then
                        ' The shortcut runs the same handler as the button, and only while the
                        ' button's permission is Enabled.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Passing Nothing is harmless because FilterButton_Click uses neither
                            ' argument.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.L Then
                        ' As with Alt+F, the shortcut is ignored unless the Clear button is
                        ' Enabled.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException brings its own error type, parameter text and user
                ' message; any other exception is recorded as error type 19 with the exception
                ' itself.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

#Region " Screen Logic "
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            'Initialise on 1st load
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            ' By De Morgan the test reads: screen not initialised, or grid dirty, or Grid_DATA not
            ' valid. Example: initialised, clean grid, valid data gives False, so the grid is not
            ' reloaded.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Takes the contact log, client and supplier IDs from the clicked row as nullable integers
        ''' and opens the editor or details screen that the button names.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Dim contactLogID = DirectCast(row.Value(Fields.Grid_Columns.ContactLogID), Integer?)
                Dim clientID = DirectCast(row.Value(Fields.Grid_Columns.ClientID), Integer?)
                Dim supplierID = DirectCast(row.Value(Fields.Grid_Columns.SupplierID), Integer?)
                ' result stays Nothing for the two details buttons and for unknown names, so the
                ' refresh at the end is skipped for them; OpenScreen's return is not kept.
                Dim result As ScreenResult = Nothing
                ' A button of the other kind than the row's owner does nothing.
                Select Case buttonName
                    Case "GRID_EDITCONTACTLOG_CLIENTBUTTON"
                        If clientID Is Nothing Then Exit Sub
                        result = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Client.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Client.Editor.SpawnParameters With {.ContactLogID = contactLogID})
                    Case "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
                        If supplierID Is Nothing Then Exit Sub
                        result = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ContactLog_Supplier.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Supplier.Editor.SpawnParameters With {.ContactLogID = contactLogID})
                    Case "GRID_EDITCLIENTBUTTON"
                        If clientID Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Client.Details.Configuration), New MIRELIA.Main.Screens.Client.Details.SpawnParameters With {.ClientID = clientID}, False)
                    Case "GRID_EDITSUPPLIERBUTTON"
                        If supplierID Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Supplier.Details.Configuration), New MIRELIA.Main.Screens.Supplier.Details.SpawnParameters With {.SupplierID = supplierID}, False)
                    Case Else
                End Select
                ' A saved, completed or deleted entry changes the list, so it is read again.
                If result IsNot Nothing AndAlso (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then FilterButton_Click(sender, EventArgs.Empty)
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                ' Double-click edits the row's log entry, with the edit button of its owner's kind.
                Dim button = If(row.Value(Fields.Grid_Columns.SupplierID) Is Nothing, Fields.Grid_Columns.EditContactLog_ClientButton, Fields.Grid_Columns.EditContactLog_SupplierButton)
                ' AndAlso binds tighter than OrElse, so the click runs when the button is Enabled,
                ' or when it is ReadOnly, not a data action and not modal; any other state does
                ' nothing. button.Name is matched against the case names in Grid_ButtonClick.
                If button.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse button.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not button.IsDataAction AndAlso _
                        Not button.ControlPermissions.IsModal Then Grid_ButtonClick(sender, button.Name, row)
            End With
        End Sub

        ''' <summary>
        ''' Clearing Grid_DATA.CacheItem before Refresh leaves no earlier result in place;
        ''' IsFilterButtonClicked goes True here and back to False on clear or on a filter change.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' The spawn parameters are replaced with a fresh instance and the combo box gets an empty
        ''' Integer?, so no action filter stays selected before the refresh.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                'Reset all filters 
                .ActionFilterIDFilterComboBox.SelectedValue = New Integer?
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves forward from the first control of the content panel; CType
        ''' requires that panel to be a TableLayoutPanel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The Filter button is enabled only while the DataBinder reports valid filters, so an
        ''' incomplete filter cannot be applied by button or by Alt+F.
        ''' </summary>
        Public Sub ActionFilterIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Dropping the cache makes the grid reload once the filter is applied again.
                    Grid_DATA.CacheItem = Nothing
                    ' On an initialised screen a changed filter clears the applied flag and hides
                    ' the content panel; during initial setup both are left as they are.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' Permissions are refreshed after the Filter button's modal permission
                    ' changes.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

#Region " UI State Methods - For UI development only "

        ''' <summary>
        ''' Refreshes the control Permissions; the screen has no state that changes them.
        ''' </summary>
        Public Sub RefreshState()
            ' ResetState runs before ApplyPermissionType so the constraints are applied on top of
            ' reset control states, not on earlier ones.
            Try
                With _cfg.Fields
                    'Reset state of all controls and menu items
                    .GridTab.ControlPermissions.ResetState()

                    'Posssibly an external screen has locked the screen? - Call ApplyPermissionType to ensure that contraints are bubbled to all buttons etc
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                ' Errors are handled as in KeyDown: recorded through SetAbortAndClose, then
                ' reported by the Finally block.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub
#End Region

    End Class
End Namespace
