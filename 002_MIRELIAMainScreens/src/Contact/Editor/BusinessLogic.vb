' Runs the screen logic of a contact editor dialog. It maps hotkeys to Save and Cancel, marks the
' form dirty on any field edit, and sets the Save, Cancel and Delete buttons' permissions and the
' Cancel caption from the binder's dirty flag and whether ContactID has a value. All shared state
' comes through the Configuration given to the constructor: Fields holds the controls and
' ContactID, DataBinder holds the dirty flag and does persistence, and DialogForm receives the
' dialog result. The key and change handlers catch exceptions, turn them into SetAbortAndClose,
' and report through MainForm.ScreenCriticalError in Finally once the abort flag is set. Saving
' runs PreSave, then Save, then closes, reloads or resets.
Option Explicit On

Imports MIRELIA.Common


Namespace Contact.Editor

''' <summary>
''' Holds no data of its own beyond a cached dirty flag and the last computed State; everything else
''' is read through _cfg on each call.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Shared hub for the screen: controls, binder, dialog form, spawn parameters and the
  ''' close/reset/abort flags all come from here, so every method depends on it being set by the
  ''' constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region ")  Approach Control  ("

  ''' <summary>
  ''' Replaced each time RefreshState runs; nothing else in this class assigns it.
  ''' </summary>
  Private _currentState As State

  ''' <summary>
  ''' Read-only view of the State computed by the last RefreshState call, so it can lag behind
  ''' ContactID if RefreshState has not been called since ContactID changed.
  ''' </summary>
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

#End Region


#Region ")  Constructors  ("

  ''' <summary>
  ''' Only stores the configuration; no handler is wired and no state is computed here, so
  ''' RefreshState must be called before CurrentState means anything.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region ")  KeyDown (or similar routing to capture hotkeys)  ("

  ''' <summary>
  ''' Every matched key ends with Exit Sub, so at most one hotkey is acted on per event and
  ''' unmatched keys pass through with no effect.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' Wraps the key routing so a failure inside a save or cancel started by Alt+S or Alt+C still
    ' goes through the abort-and-close reporting below.
    Try
      'Centralised Hotkey logic
      With _cfg
        ' F7 and F8 call the same selection helper from the currently active control, differing
        ' only in the Boolean passed.
        If e.KeyCode = System.Windows.Forms.Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub

        ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then 'Save
          ' F12 only highlights the Save button; it does not run a save, unlike Alt+S below.
          _cfg.Fields.MainSaveButton.Highlight()
          Exit Sub
        ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then 'Save
          ' The shortcut acts only when Save currently has Enabled permission; any other permission
          ' type makes it do nothing. MainSaveButton_Click has no Try of its own, so exceptions
          ' from a save started here are handled by the catches of this method.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then 'Cancel
          ' F11 only highlights Cancel; Alt+C is the key that actually closes the dialog.
          _cfg.Fields.MainCancelButton.Highlight()
          Exit Sub
        ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then 'Cancel
          ' Alt+C acts only when Cancel's current permission is Enabled.
          ' Main_RefreshControlPermissions gives Cancel Enabled modal permission on every call, so
          ' this check mostly depends on how the current permission is derived from it.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            ' Cancel ends the dialog right away with no dirty check, so unsaved edits are dropped
            ' without asking.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
      End With

    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      ' A ScreenDataException keeps its own error type, message, parameter text and user message
      ' when turned into an abort.
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      ' Any other exception is handed over whole, under the fixed error code 19 with no message
      ' text.
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      ' Runs after either catch, so the critical-error report is made in the same call that set
      ' the abort flag; it also fires if the flag was already set on _cfg before this call.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "KeyDown")
    End Try
  End Sub

#End Region

#Region ")  Control Value Changed Event Handlers  ("

  ''' <summary>
  ''' Any text change sets the dirty flag without comparing against the loaded value, so typing a
  ''' character and deleting it again still leaves the form dirty and Save enabled.
  ''' </summary>
  Public Sub [DepartmentTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        ' Refreshes the button permissions right after the dirty flag is set, so Save becomes
        ' usable on the first edit.
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "DepartmentTextBox_TextChanged")
    End Try
  End Sub 'DepartmentTextBox_TextChanged

  ''' <summary>
  ''' Same pattern as the other field handlers: mark dirty, then refresh the button permissions.
  ''' </summary>
  Public Sub [EmailAddressTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "EmailAddressTextBox_TextChanged")
    End Try
  End Sub 'EmailAddressTextBox_TextChanged

  ''' <summary>
  ''' The fax number text change follows the same dirty-and-refresh pattern; no validation of the
  ''' value happens here.
  ''' </summary>
  Public Sub [FaxNoTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "FaxNoTextBox_TextChanged")
    End Try
  End Sub 'FaxNoTextBox_TextChanged

  ''' <summary>
  ''' Marks the form dirty for any first name change, including one that clears the field.
  ''' </summary>
  Public Sub [FirstNameTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "FirstNameTextBox_TextChanged")
    End Try
  End Sub 'FirstNameTextBox_TextChanged

  ''' <summary>
  ''' A home phone text change feeds the same dirty flag as every other field, so the save logic
  ''' cannot tell which field changed.
  ''' </summary>
  Public Sub [HomePhoneTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "HomePhoneTextBox_TextChanged")
    End Try
  End Sub 'HomePhoneTextBox_TextChanged

  ''' <summary>
  ''' The check box handlers react to toggle events, so toggling a box and toggling it back still
  ''' leaves the form dirty.
  ''' </summary>
  Public Sub [IsActiveCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsActiveCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Same as the other check boxes: any toggle sets the dirty flag whatever the final state is.
  ''' </summary>
  Public Sub [IsInstallationContactCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsInstallationContactCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsInstallationContactCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Invoice contact toggle marks the form dirty and refreshes the permissions.
  ''' </summary>
  Public Sub [IsInvoiceContactCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsInvoiceContactCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsInvoiceContactCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Key contact toggle follows the same pattern; the checked value itself is not read here.
  ''' </summary>
  Public Sub [IsKeyContactCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsKeyContactCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsKeyContactCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Sales contact toggle marks the form dirty and refreshes the permissions.
  ''' </summary>
  Public Sub [IsSalesContactCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsSalesContactCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsSalesContactCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Technical contact toggle marks the form dirty and refreshes the permissions.
  ''' </summary>
  Public Sub [IsTechnicalContactCheckBox_ToggleStateChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "IsTechnicalContactCheckBox_ToggleStateChanged")
    End Try
  End Sub 'IsTechnicalContactCheckBox_ToggleStateChanged

  ''' <summary>
  ''' Last name change sets the dirty flag and refreshes the button permissions.
  ''' </summary>
  Public Sub [LastNameTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "LastNameTextBox_TextChanged")
    End Try
  End Sub 'LastNameTextBox_TextChanged

  ''' <summary>
  ''' Mobile phone change marks the form dirty; the text is not checked here.
  ''' </summary>
  Public Sub [MobilePhoneTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "MobilePhoneTextBox_TextChanged")
    End Try
  End Sub 'MobilePhoneTextBox_TextChanged

  ''' <summary>
  ''' Notes change marks the form dirty, so even whitespace edits enable Save.
  ''' </summary>
  Public Sub [NotesTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "NotesTextBox_TextChanged")
    End Try
  End Sub 'NotesTextBox_TextChanged

  ''' <summary>
  ''' Office phone change marks the form dirty and refreshes the permissions.
  ''' </summary>
  Public Sub [OfficePhoneTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "OfficePhoneTextBox_TextChanged")
    End Try
  End Sub 'OfficePhoneTextBox_TextChanged

  ''' <summary>
  ''' Position change marks the form dirty and refreshes the permissions.
  ''' </summary>
  Public Sub [PositionTextBox_TextChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "PositionTextBox_TextChanged")
    End Try
  End Sub 'PositionTextBox_TextChanged

  ''' <summary>
  ''' Fires on a selected-value change rather than a text edit, so choosing an entry in the combo
  ''' box, even one equal to the loaded value, marks the form dirty.
  ''' </summary>
  Public Sub [TitleIDComboBox_SelectedValueChanged](ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "TitleIDComboBox_SelectedValueChanged")
    End Try
  End Sub 'TitleIDComboBox_SelectedValueChanged

  ''' <summary>
  ''' Last dirty value seen by Main_RefreshControlPermissions. It starts False, so the first call on
  ''' a dirty binder counts as a change.
  ''' </summary>
  Private _isDirty As Boolean
  ''' <summary>
  ''' The userInteractionType and gridName arguments are not read; the result depends only on
  ''' DataBinder.IsDirty and ContactID.HasValue.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      ' The cached flag is brought up to date with the binder only when the two differ.
      If _cfg.DataBinder.IsDirty <> _isDirty Then
        Dim modeSave As CloudStreet.WinForms.Security.PermissionType
        Dim modeCancel As CloudStreet.WinForms.Security.PermissionType
        _isDirty = _cfg.DataBinder.IsDirty
        If _cfg.DataBinder.IsDirty Then
          modeSave = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          modeCancel = CloudStreet.WinForms.Security.PermissionType.Disabled
        Else
          modeSave = CloudStreet.WinForms.Security.PermissionType.Enabled
          modeCancel = CloudStreet.WinForms.Security.PermissionType.Enabled
        End If
      End If

      'Save/Cancel is always enabled, except for Read Only forms:
      Dim setReadonly = True

      'The SAVE button is always enabled when the form is Dirty, unless:
      If _cfg.DataBinder.IsDirty Then
        If setReadonly Then
          ' Dirty: Save is given Enabled modal permission.
          .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If
      Else
        ' Clean form: Save gets Disabled modal permission. For example, just after a load with
        ' IsDirty False, Save is disabled; after one keystroke, the handler sets IsDirty True and
        ' this method gives Save Enabled permission instead.
        .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
      End If

      'The CANCEL button caption also changes when we are 'dirty':
      If Not _cfg.DataBinder.IsDirty Then
        ' On a clean form the Cancel button goes back to its default caption, which is set outside
        ' this class.
        .MainCancelButton.ResetCaption()
      Else
        ' While dirty, the caption is set to the fixed text shown here, replacing whatever default
        ' caption the button has.
        .MainCancelButton.Caption = "&Cancel"
      End If


      'Delete button is enabled if we are not new:
      .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      ' ContactID is nullable. With a value the record exists and can be deleted, and without one
      ' (a new contact) Delete is disabled. For example, opening with ContactID 42 enables Delete,
      ' and opening a new contact with no ID disables it.
      If .ContactID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
      End If
    End With
  End Sub

#End Region

#Region ")  Control State  ("

  ''' <summary>
  ''' Builds a new State each call: the first argument is True when ContactID has no value, the
  ''' second when it has one, so exactly one of them is True.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Dim _newState As New State(Not (.ContactID.HasValue), .ContactID.HasValue)
      Return _newState
    End With
  End Function

  ''' <summary>
  ''' Computes the state first, then resets and reapplies permissions, so later reads of
  ''' CurrentState match the permissions just applied.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        'Reset the CONTROL STATE Cache
        .MainSaveButton.ControlPermissions.ResetState()
        ' Only Save and Delete are reset and reapplied here; Cancel's permissions are left as they
        ' are.
        .MainDeleteButton.ControlPermissions.ResetState()

        ' Applying comes after both resets so the buttons pick up permissions computed from a
        ' cleared cache rather than stale values.
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With
    Catch exp As MIRELIA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(CInt(exp.ErrorType), exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage, Nothing)

    Catch exp As Exception
      _cfg.SetAbortAndClose(19, Nothing, exp, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Contact\Contact.Editor\BusinessLogic.vb", "RefreshState")
    End Try
  End Sub

#End Region

#Region ")  Button Click Event Handlers  ("

  ''' <summary>
  ''' Saves only when Save has Enabled permission and PreSave returns True; if either check fails it
  ''' exits with nothing saved. After a successful save it closes, reloads or resets according to
  ''' the configuration flags. There is no Try here, so exceptions go to the caller.
  ''' </summary>
  Public Sub [MainSaveButton_Click](ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' _actionEach is never changed below, so finishing depends only on what Main_Save returns.
    Dim _actionBulk As Boolean = True
    Dim _actionEach As Boolean = True
    Dim _readytoClose As Boolean = False
    With _cfg.Fields
      ' Re-checks Save's permission, so a call from the Alt+S hotkey or from code cannot save when
      ' the button itself is not Enabled.
      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub
      ' A False from PreSave stops the save with nothing written and the dialog left open.
      If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
      _actionBulk = _cfg.DataBinder.Main_Save()       ' execute and pass back status for bulk item
      If _actionBulk Then _readytoClose = True

      ' Close wins over reload. With IsCloseOnSave True the dialog result is set to OK. With both
      ' flags False, the saved ContactID is copied into SpawnParameters and Refresh reloads that
      ' record.
      If _actionBulk And _actionEach Then      ' If finished
        If _cfg.IsCloseOnSave Then            ' and Close flag set, then close
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then            ' otherwise reload the saved record
          ' Clearing IsInitialised before Refresh makes the refresh treat the screen as
          ' uninitialised and load it again.
          _cfg.IsInitialised = False
          ' Copies the ID into SpawnParameters first so a record saved as new reloads under the ID
          ' the save produced, assuming Main_Save wrote it back into Fields.
          _cfg.SpawnParameters.ContactID = .ContactID
          _cfg.Refresh()
        End If
      End If

      If _actionBulk And _actionEach Then      ' If finished
        ' Reset runs in its own block, so with IsResetOnSave True and IsCloseOnSave False the
        ' screen is refreshed without a ContactID being passed on. If both flags are True, the OK
        ' result is set and then this refresh also runs.
        If _cfg.IsResetOnSave Then            ' and Reset flag set, then reset
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If

    End With
  End Sub

  Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' Setting the dialog result ends a modally shown dialog; no dirty check or confirmation
      ' happens, so unsaved edits are lost.
      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End With
  End Sub

  Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' Only a Yes answer proceeds; No leaves the record and the dialog untouched.
      Dim dr As System.Windows.Forms.DialogResult = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
      If dr = System.Windows.Forms.DialogResult.Yes Then
        Dim bulkResult As Boolean = False
        ' Delete reports success as a Boolean; on False the dialog stays open and no result is
        ' set.
        bulkResult = _cfg.DataBinder.Delete()
        If bulkResult Then
          ' On success the dialog closes with OK, the same result as a save with IsCloseOnSave, so
          ' the caller sees both as a completed action.
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
      End If
    End With
  End Sub

#End Region


End Class

End Namespace
