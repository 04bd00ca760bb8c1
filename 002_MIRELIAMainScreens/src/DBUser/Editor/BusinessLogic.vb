Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Structures

Namespace DBUser.Editor
    ''' <summary>
    ''' Screen logic for the user editor, after the part editor's: any edit marks the record dirty
    ''' and refreshes the buttons; Save, Delete (after a confirmation) and Close.
    ''' </summary>
    Public Class BusinessLogic
#Region "Member Variables"
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Add and Edit are always opposites, with Add when the fields hold no DBUserID. Only
        ''' RefreshState replaces this value.
        ''' </summary>
        Private _currentState As State
#End Region
#Region "Constructors"
        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub
#End Region
#Region "Events"
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        ''' <summary>
        ''' F7 and F8 move focus backwards and forwards. F11 and F12 only highlight a button. Alt+C
        ''' and Alt+S press it, but only when its permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Any exception ends in SetAbortAndClose. The Finally shows the critical error
            ' whenever the abort flag is set, including when an earlier call set it.
            Try
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' MainSaveButton_Click repeats this check, so the save is skipped on either
                    ' path when Save is not Enabled.
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.MainSaveButton.Select()
                        ' The handler reads neither argument, so Nothing is passed for both.
                        MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' CancelButton_Click closes with Cancel without checking IsDirty, so
                        ' unsaved edits are dropped with no prompt.
                        CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Every field change handler only calls FieldChanged, so a new input needs its event
        ''' routed the same way.
        ''' </summary>
        Public Sub DisplayNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub EmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub IsEngineerCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub IsRelationshipContactCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub OfficePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub RegionIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub UserInitialsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub UserNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub
        Public Sub UserRoleIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            FieldChanged()
        End Sub

        ''' <summary>
        ''' Any edit marks the record dirty before permissions are refreshed, so Save becomes
        ''' enabled.
        ''' </summary>
        Private Sub FieldChanged()
            Try
                ' IsDirty must be set first because Main_RefreshControlPermissions reads it to
                ' enable Save.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#Region "Main Business Methods"
        ''' <summary>
        ''' Save is enabled once something has changed; Close always; Delete once the user is saved.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                ' Example: after typing into UserNameTextBox, IsDirty is True, so Save is Enabled
                ' and Cancel reads "&Cancel". When IsDirty is False, Save is Disabled and the
                ' caption is reset.
                .MainSaveButton.ControlPermissions.ModalPermissionType = If(isDirty, PermissionType.Enabled, PermissionType.Disabled)

                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Delete depends only on whether a DBUserID is held, not on IsDirty, so a new user
                ' that has not been saved cannot be deleted.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = If(.DBUserID.HasValue, PermissionType.Enabled, PermissionType.Disabled)
            End With
        End Sub
#End Region
#Region "State"
        Protected Function GetState() As State
            With _cfg.Fields
                ' Add is the negation of Edit, so exactly one of them is True.
                Return New State(Not .DBUserID.HasValue, .DBUserID.HasValue)
            End With
        End Function
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Both buttons are reset before their permission type is applied, so each call
                    ' applies the permission to freshly reset state.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region
#Region "Main Toolbar"
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                ' Direct calls, such as the Alt+S path, are refused here when Save is not Enabled.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Return
                ' If either step returns False, the click ends and the dialog stays open with the
                ' edits in place.
                If Not _cfg.DataBinder.Main_PreSave Then Return
                If Not _cfg.DataBinder.Main_Save() Then Return

                ' With IsCloseOnSave the dialog closes with OK. Otherwise the screen is marked
                ' uninitialised and refreshed in place.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    _cfg.IsInitialised = False
                    ' Example: when IsResetOnSave is True, Nothing is passed, so the refresh
                    ' starts without a user ID. When it is False, the current DBUserID is passed.
                    _cfg.SpawnParameters.DBUserID = If(_cfg.IsResetOnSave, Nothing, .DBUserID)
                    _cfg.Refresh()
                End If
            End With
        End Sub
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub
        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
            ' Only a Yes answer continues, and if Delete returns False the dialog stays open.
            ' Unlike Save, this handler checks no permission.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this user?") <> DialogResult.Yes Then Return
            If _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
        End Sub
#End Region

    End Class
End Namespace
