' Runs the machine details screen by reading and writing the screen's Fields and DataBinder
' through the shared configuration object. Navigation handlers open related list screens or
' dialogs seeded with the current client, machine, range and supplier IDs. Every field-change
' handler marks the binder dirty and calls Main_RefreshControlPermissions, which validates
' required fields and, when dirtiness changes, switches the main form and this screen's buttons
' between modal and normal permissions. RefreshState separately builds a State from field values
' and disables buttons that do not fit it. Save persists through the data binder and reloads;
' Cancel either closes a new record or reloads an existing one.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers.GeneralHelpers
Imports MIRELIA.Common.Structures.ScreenData

Namespace Machine.Details
    ''' <summary>
    ''' Holds only three pieces of its own data: the configuration reference, the last computed
    ''' State and the last applied modal mode; everything else lives in _cfg.Fields and
    ''' _cfg.DataBinder.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor and never reassigned; every handler reaches fields, data
        ''' binder, abort flags and the other BusinessLogic methods through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Nothing until RefreshState first runs; each RefreshState call replaces it with a fresh
        ''' State rather than updating it.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Stores the current application state (active and modal windows and controls)
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                ' Returns Nothing if read before the first RefreshState call.
                Return _currentState
            End Get
        End Property
        ''' <summary>
        ''' Only stores the configuration; no state or permissions are computed here, so
        ''' RefreshState must run before CurrentState or the state-based permissions mean anything.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub
#Region "Event handling (for custom methods used in the screen)"
        ''' <summary>
        ''' Opens the ancillary equipment list, passing client, machine and machine range IDs;
        ''' unlike the issue and job handlers it also sends MachineRangeID. There is no Try block,
        ''' so any exception from OpenScreen goes back to the caller.
        ''' </summary>
        Public Sub VIEWANCILLARYEQUIPMENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.AncillaryEquipment.List.Configuration), New Global.MIRELIA.Main.Screens.AncillaryEquipment.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .MachineID = _cfg.Fields.MachineID, .MachineRangeID = _cfg.Fields.MachineRangeID}, False)

            End With
        End Sub
        ''' <summary>
        ''' Same shape as the ancillary equipment handler, sending client, machine and machine range
        ''' IDs to the spare part list.
        ''' </summary>
        Public Sub VIEWSPAREPARTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.SparePart.List.Configuration), New Global.MIRELIA.Main.Screens.SparePart.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .MachineID = _cfg.Fields.MachineID, .MachineRangeID = _cfg.Fields.MachineRangeID}, False)

            End With
        End Sub
        ''' <summary>
        ''' Sends only client and machine IDs; the issue list gets no machine range.
        ''' </summary>
        Public Sub VIEWISSUEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.Issue.List.Configuration), New Global.MIRELIA.Main.Screens.Issue.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .MachineID = _cfg.Fields.MachineID}, False)

            End With
        End Sub
        ''' <summary>
        ''' Sends only client and machine IDs; RefreshState disables this button in the Add state
        ''' and when the OrderStatusID_Cancelled flag is set.
        ''' </summary>
        Public Sub VIEWJOBBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.Job.List.Configuration), New Global.MIRELIA.Main.Screens.Job.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .MachineID = _cfg.Fields.MachineID}, False)

            End With
        End Sub
        ''' <summary>
        ''' Opens the machine editor as a dialog for the current MachineID and waits for its result
        ''' before deciding whether to reopen this screen.
        ''' </summary>
        Public Sub EDITMACHINEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
                result = App.MainForm.OpenDialog(GetType(Global.MIRELIA.Main.Screens.Machine.Editor.Configuration), New Global.MIRELIA.Main.Screens.Machine.Editor.SpawnParameters() With {.MachineID = _cfg.Fields.MachineID})
                ' The cast runs before the Cancel check, so it happens on every close of the
                ' dialog, whatever the result.
                Dim resultFields As Global.MIRELIA.Main.Screens.Machine.Editor.Fields = DirectCast(result.Fields, Global.MIRELIA.Main.Screens.Machine.Editor.Fields)
                ' Any result other than Cancel counts as accepted, including results other than
                ' OK.
                If result.Result <> DialogResult.Cancel Then
                    ' If the editor returns no MachineID, nothing is reopened and this screen
                    ' keeps its current data.
                    If resultFields.MachineID IsNot Nothing Then
                        ' Opens a details screen for the ID the editor returned, not the ID this
                        ' screen was showing.
                        MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.Machine.Details.Configuration), New Global.MIRELIA.Main.Screens.Machine.Details.SpawnParameters() With {.MachineID = resultFields.MachineID}, False)

                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Passes SupplierID as it stands, including Nothing; RefreshState disables this button in
        ''' the Add state.
        ''' </summary>
        Public Sub MAIN_EDITSUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Global.MIRELIA.Main.Screens.Supplier.Details.Configuration), New Global.MIRELIA.Main.Screens.Supplier.Details.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID}, False)

            End With
        End Sub
        ''' <summary>
        ''' Builds the machine history report for the current machine and tries to open it as a PDF;
        ''' failures are reported here instead of aborting the screen.
        ''' </summary>
        Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' Reads MachineID.Value directly; RefreshState disables this button in the Add
                    ' state, which is when MachineID is Nothing.
                    Dim report = New CloudStreet.Reporting.Helpers.ReportHelper(New Common.Reports.MachineHistory.Custom.Report(.MachineID.Value))
                    ' OpenAsPDF returning False is the non-exception failure path, which shows the
                    ' helper's own ErrorMessage to the user.
                    If report.OpenAsPDF Then
                        Exit Sub
                    Else
                        MessageBoxHelper.ShowOK(report.ErrorMessage)
                        Exit Sub
                    End If
                Catch ex As Common.Structures.CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    ' Any other failure is only logged; the user sees no message and the screen is
                    ' not aborted.
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try
            End With
        End Sub

#End Region
#Region "Event handling (special methods)"
        ''' <summary>
        ''' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C also run the handler, but
        ''' only on the Main tab and only when that button has Enabled permission.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Each branch returns as soon as its key matches without setting e.Handled, and keys
            ' that match no branch are simply ignored.
            Try
                With _cfg
                    ' F7 and F8 call SelectNextControl from the active control with False and True
                    ' respectively and do nothing else.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' The tab is matched by the literal text "Main"; on any other tab F12 does
                        ' nothing.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The permission check mirrors the one inside MainSaveButton_Click, so a
                        ' disabled Save button cannot be triggered from the keyboard either.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            ' Calls the handler directly with Nothing for sender and e;
                            ' MainSaveButton_Click reads neither.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' CancelButton_Click does no permission check of its own, so this
                        ' condition is the only gate on the Alt+C path.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            ' Calls the cancel handler directly with Nothing for sender and e,
                            ' which it does not read.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex1 As Common.Structures.ScreenDataException
                ' Screen data errors pass their own type, message, parameter text and user message
                ' through to the abort call.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                ' Any other exception is recorded as an unhandled screen exception and the
                ' exception object itself is passed along.
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex2)
            Finally
                ' Runs on every exit path, so a critical error is raised whenever the abort flag
                ' is set, even if it was set before this call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region
#Region "Event handling (for validated business objects)"
        ''' <summary>
        ''' Opens the supplier selector with SupplierID Nothing rather than the current supplier,
        ''' and on acceptance copies both ID and name into the fields.
        ''' </summary>
        Sub SupplierIDSelectorButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters() With {.SupplierID = Nothing})
                If result.Result <> DialogResult.Cancel Then
                    ' The old ID is captured first so the change test below can compare it with
                    ' the newly chosen ID.
                    Dim previousValue = .SupplierID
                    ' The two assignments are bracketed by IsSuppressEvents; the dirty marking is
                    ' then done by one explicit call below, and only when the ID really changed.
                    WFSV.IsSuppressEvents = True
                    .SupplierID = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierID
                    .SupplierIDSelector.Value = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierName
                    WFSV.IsSuppressEvents = False

                    ' The null clauses are needed because <> returns Nothing when either side is
                    ' Nothing. For example, previous Nothing and new 7 gives Nothing OrElse True,
                    ' which is True; previous 3 and new 3 fails every clause, so the screen stays
                    ' clean.
                    If previousValue <> .SupplierID OrElse (previousValue Is Nothing AndAlso .SupplierID IsNot Nothing) OrElse (previousValue IsNot Nothing AndAlso .SupplierID Is Nothing) Then
                        ' Reuses the selector's change handler to mark the binder dirty and
                        ' revalidate, exactly as if the text had been edited.
                        _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shared pattern for every field-change handler below: set the binder dirty without
        ''' comparing values, then revalidate with interaction type None. Errors follow the same
        ''' abort-and-close path as KeyDown.
        ''' </summary>
        Sub DefaultEngineerUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' Same error mapping as KeyDown: screen data errors keep their details and
                ' anything else becomes an unhandled screen exception.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Dirtiness is set on every text change, so typing and then restoring the original text
        ''' still leaves Save enabled until the user saves or cancels.
        ''' </summary>
        Sub InstallationPackTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern as the other field handlers, triggered by a date value
        ''' change.
        ''' </summary>
        Sub InstallationPackSentDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a change of the selected control system.
        ''' </summary>
        Sub MachineControlSystemIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a purchase order text change.
        ''' </summary>
        Sub MazakPOTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a specification text change.
        ''' </summary>
        Sub SpecificationDetailsTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Also called directly by SupplierIDSelectorButton_Click after a supplier change, so the
        ''' sender and e it gets may belong to that button.
        ''' </summary>
        Sub SupplierIDSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a warranty end date change.
        ''' </summary>
        Sub WarrantyEndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a warranty period text change.
        ''' </summary>
        Sub WarrantyPeriodTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same dirty-and-revalidate pattern, triggered by a warranty start date change.
        ''' </summary>
        Sub WarrantyStartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Model
                    _cfg.DataBinder.IsDirty = True

                    'UI
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region
#Region "Methods used for validating the form (MainValidator)"
        ''' <summary>
        ''' Last modal mode pushed to the main form; it starts False, so a refresh on a clean binder
        ''' skips the main-form updates until the binder first becomes dirty.
        ''' </summary>
        Dim mainIsModal As Boolean
        ''' <summary>
        ''' Refreshes the control permissions and validates the screen
        ''' </summary>
        ''' <param name="userInteractionType"></param>
        ''' <param name="gridName"></param>
        ''' <remarks>Used to validate the screen after a control value changed</remarks>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Recomputes two things: modal mode, which follows binder dirtiness and is applied
            ' only on a change, and Save/Cancel permissions, which are reset on every call.
            With _cfg.Fields
                'Set the main form view-mode
                Dim isModal As Boolean = _cfg.DataBinder.IsDirty

                '*** VALIDATION OF THE MAIN SCREEN FIELDS (only relevant fields go here)
                Dim mainIsValid As Boolean = True
                ' Main_IsValid checks only the required IDs; its result affects Save and nothing
                ' else.
                If Not Main_IsValid() Then
                    mainIsValid = False
                End If

                ' Main form and navigation permissions are touched only when dirtiness flips.
                ' Repeated edits while already dirty skip this block entirely.
                If mainIsModal <> isModal Then
                    'Set the form modal mode
                    mainIsModal = isModal
                    WinForms.Base.App.MainForm.IsModal = isModal

                    ' Both permissions default to Enabled for the clean case. Dirty makes other
                    ' windows and the menus ReadOnly and this screen's navigation buttons
                    ' Disabled, so the user must save or cancel first.
                    Dim nonModalPermission As WinForms.Security.PermissionType = WinForms.Security.PermissionType.Enabled
                    Dim modalPermission As WinForms.Security.PermissionType = WinForms.Security.PermissionType.Enabled
                    If isModal Then
                        nonModalPermission = WinForms.Security.PermissionType.ReadOnly
                        modalPermission = WinForms.Security.PermissionType.Disabled
                    End If
                    'Apply the modal changes to current screen
                    WinForms.Base.App.MainForm.SetNonActiveWindows(nonModalPermission)
                    WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonModalPermission
                    WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonModalPermission
                    ' The buttons listed here are the ones that leave or replace this screen's
                    ' data, so they must not be usable while edits are pending.
                    .ViewAncillaryEquipmentButton.ControlPermissions.ModalPermissionType = modalPermission
                    .ViewSparePartButton.ControlPermissions.ModalPermissionType = modalPermission
                    .ViewIssueButton.ControlPermissions.ModalPermissionType = modalPermission
                    .ViewJobButton.ControlPermissions.ModalPermissionType = modalPermission
                    .EditMachineButton.ControlPermissions.ModalPermissionType = modalPermission
                    .ExportReportButton.ControlPermissions.ModalPermissionType = modalPermission
                    .Main_EditSupplierButton.ControlPermissions.ModalPermissionType = modalPermission
                End If

                'update State Confirm/Cancel
                If isModal AndAlso mainIsValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If
                ' Cancel stays available for a new record with no MachineID even when clean, so an
                ' unsaved new screen can always be closed.
                If isModal OrElse .MachineID Is Nothing Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If

            End With
        End Sub

        ''' <summary>
        ''' Returns False as soon as SalesOrderID, SaleTypeID or SupplierID is Nothing; no other
        ''' field is checked, and values are not range-checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            'Check the fields values
            With _cfg.Fields
                If .SalesOrderID Is Nothing Then
                    Return False
                End If
                If .SaleTypeID Is Nothing Then
                    Return False
                End If
                If .SupplierID Is Nothing Then
                    Return False
                End If


            End With
            Return True

        End Function

#End Region
#Region "Methods used for refreshing menus (state refreshing)"
        ''' <summary>
        ''' Used to store the state of the current application (active windows, modals etc)
        ''' </summary>
        ''' <remarks></remarks>
        ''' <returns>a class containing the state</returns>
        Protected Function GetState() As State
            With _cfg.Fields
                ' Builds the five state inputs from the fields: MachineID missing, MachineID
                ' present, HasBeenTransferred exactly True, an empty serial number, and
                ' OrderStatusID exactly 5.
                Dim s As New State(.MachineID Is Nothing,
                                .MachineID IsNot Nothing,
                                ExactMatch(.HasBeenTransferred, True),
                                .SerialNoTextBox.Value Is Nothing,
                             ExactMatch(.OrderStatusID, 5))


                Return s
            End With
        End Function

        ''' <summary>
        ''' Refreshes the state of the form (permissions)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshState()
            ' Works in three phases, reset, disable and apply, so that a button disabled by an
            ' earlier state can become enabled again once the state changes.
            Try
                Dim screenFields As Fields = _cfg.Fields
                'Get the current state object
                _currentState = GetState()

                'Set the initial state permissions
                screenFields.MainTab.ControlPermissions.ResetState()
                screenFields.ViewAncillaryEquipmentButton.ControlPermissions.ResetState()
                screenFields.ViewSparePartButton.ControlPermissions.ResetState()
                screenFields.ViewIssueButton.ControlPermissions.ResetState()
                screenFields.ViewJobButton.ControlPermissions.ResetState()
                screenFields.EditMachineButton.ControlPermissions.ResetState()
                screenFields.ExportReportButton.ControlPermissions.ResetState()
                screenFields.Main_EditSupplierButton.ControlPermissions.ResetState()


                'change state permission:
                If _currentState.Add Then screenFields.ViewAncillaryEquipmentButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.Add Then screenFields.ViewSparePartButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.Add Then screenFields.ViewIssueButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.Add Then screenFields.ViewJobButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.OrderStatusID_Cancelled Then screenFields.ViewJobButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.Add Then screenFields.EditMachineButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.HasBeenTransferred Then screenFields.EditMachineButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.HasNoSerialNo Then screenFields.EditMachineButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.OrderStatusID_Cancelled Then screenFields.EditMachineButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled

                If _currentState.Add Then screenFields.ExportReportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                If _currentState.Add Then screenFields.Main_EditSupplierButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled

                'Apply the current state
                screenFields.ViewAncillaryEquipmentButton.ControlPermissions.ApplyPermissionType()
                screenFields.ViewSparePartButton.ControlPermissions.ApplyPermissionType()
                screenFields.ViewIssueButton.ControlPermissions.ApplyPermissionType()
                screenFields.ViewJobButton.ControlPermissions.ApplyPermissionType()
                screenFields.EditMachineButton.ControlPermissions.ApplyPermissionType()
                screenFields.ExportReportButton.ControlPermissions.ApplyPermissionType()
                screenFields.Main_EditSupplierButton.ControlPermissions.ApplyPermissionType()
                screenFields.MainTab.ControlPermissions.ApplyPermissionType()
            Catch exData As Common.Structures.ScreenDataException
                ' Same error mapping as the event handlers, with the same critical-error check in
                ' Finally.
                _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing, exData.ParameterText, exData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region
#Region "Save and Cancel buttons"
        ''' <summary>
        ''' Send the view data to the model
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ''Temp fix for multiple saving when click in "Save" button for a long time.
            ''check control permission(.FULL) of Save Button
            Dim bIsOK As Boolean = True
            Dim bCreateNew As Boolean = True
            Dim bAfterNew As Boolean = False

            With _cfg.Fields
                ' Nothing is saved unless the button currently has Enabled permission. This also
                ' covers Alt+S, which calls this handler directly.
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled) Then
                    ' Main_PreSave acts as a gate; when it returns False, Main_Save is not called
                    ' and the screen keeps its edits.
                    If _cfg.DataBinder.Main_PreSave() Then
                        bIsOK = _cfg.DataBinder.Main_Save()
                        If bIsOK Then bAfterNew = True
                        ' After a successful save the screen is reloaded through Refresh; on
                        ' failure the edited values stay in place.
                        If bIsOK And bCreateNew Then _cfg.Refresh()
                    End If
                Else
                    ' Leaving here without saving also covers the Alt+S path, which reaches this
                    ' handler directly.
                    Return
                End If
            End With


        End Sub
        ''' <summary>
        ''' Undo all the screen changes
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Behaviour depends on whether the record already exists: a new record is discarded
            ' and closed, while an existing one is reloaded.
            With _cfg.Fields
                ' Clearing IsDirty before the refresh makes Main_RefreshControlPermissions leave
                ' modal mode and re-enable other windows and menus before the screen closes.
                If .MachineID Is Nothing Then
                    'Data binder not dirty
                    _cfg.DataBinder.IsDirty = False
                    'recalculate the state
                    Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Both)
                    'close the current screen
                    WinForms.Base.App.MainForm.CloseScreen(_cfg)
                Else
                    'Reload the model (from cache)
                    _cfg.Refresh()
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
