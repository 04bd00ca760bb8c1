' Handles the Issue editor's user actions: shortcut keys, picking a client, edits to the title and
' machine fields, and the Save and Cancel buttons. Each edit handler marks the shared DataBinder
' dirty and then calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether
' Save is Enabled. MainSaveButton_Click later refuses to run unless that permission is Enabled.
' Choosing a client reloads the machine list through ClientIDSelector_TextChanged, which also
' clears the chosen machine, so a new one must be picked. Most handlers share one error pattern: a
' failure becomes an abort request on the Configuration, and the Finally block reports a critical
' screen error whenever that request is set.
Namespace Issue.Editor
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the Add/Edit state last computed by RefreshState. Until RefreshState first runs it
        ''' is the default State, with both flags False.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight
        ''' Save and Cancel, while Alt+S and Alt+C actually press them. The F-keys are tested first,
        ''' so when keys are held together the first branch that fits wins.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S does nothing unless Save is currently Enabled, so the shortcut
                        ' cannot save what the button itself would refuse.
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' As with Alt+S, Alt+C is ignored unless Cancel is currently Enabled.
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type and user text. Any other
                ' exception is reported under error type 19 with the exception attached.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' Runs on every exit, so an abort requested by either catch is reported to
                ' MainForm before the handler returns.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Opens the client selector with no client preselected. A Cancel result leaves the client
        ''' field untouched.
        ''' </summary>
        Public Sub ClientIDSelectorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim parms As New Client.Selector.SpawnParameters With {.ClientID = Nothing}
                Dim VR As CloudStreet.WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(Client.Selector.Configuration), parms)
                If (VR.Result <> Windows.Forms.DialogResult.Cancel) Then
                    Dim OldValue As Integer? = .ClientID
                    ' Events are suppressed around the writes of the ID and the display name. The
                    ' dependent reload is then invoked explicitly below, and only when the ID
                    ' changed.
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ClientID = CType(VR.Fields, Client.Selector.Fields).ClientID
                    .ClientIDSelector.Value = CType(VR.Fields, Client.Selector.Fields).ClientName
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    ' With nullable Integers, <> yields Nothing, which is not taken as true, when
                    ' either side is Nothing, so the other two clauses catch changes to or from no
                    ' client. For example, old Nothing and new 5 passes on the second clause,
                    ' while old 5 and new 5 passes none and skips the reload.
                    If (OldValue <> .ClientID) OrElse (OldValue Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (OldValue IsNot Nothing AndAlso .ClientID Is Nothing) Then
                        _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Re-derives the machine choices from the current client. The selected machine is cleared
        ''' first, so Main_IsValid stays False, and Save stays Disabled, until a machine is chosen
        ''' again.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    .MachineIDComboBox.SelectedValue = Nothing
                    If .ClientID IsNot Nothing Then
                        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                        ' Loads this client's machine list into the screen cache. An unsuccessful
                        ' result is rethrown as a ScreenDataException, so the catch below aborts
                        ' the screen.
                        SCREENDATA.MachineIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Machine_SimpleList.Get((.ClientID), True, , )
                        If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        ' Binds the list with MACHINEID as the value and MACHINEFULLNAME as the
                        ' display text, with events suppressed while it loads.
                        .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        ' With no client there is nothing to list, so the machine combo is made
                        ' read-only.
                        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    End If
                    ' A client change always marks the data dirty, which is what allows Save to
                    ' become Enabled.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                                   ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub IssueTitleTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Any title change marks the data dirty and re-evaluates Save, so Save follows
                    ' the title as it is typed.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                                   ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub MachineIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Works like the title handler: a machine change marks the data dirty and
                    ' re-evaluates Save.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                                   ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Save is Enabled only when the data is dirty and every required field is set; otherwise
        ''' it is Disabled. While dirty, Cancel is captioned "&amp;Cancel", giving it the Alt+C
        ''' accelerator.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Keeps the dirty value from the previous call, separately for each BusinessLogic
            ' instance, and starts as False.
            Static oldIsDirty As Boolean
            With _cfg.Fields
                Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim IsValid As Boolean = True
                If Not Main_IsValid() Then
                    IsValid = False
                End If
                If IsDirty <> oldIsDirty Then
                    oldIsDirty = IsDirty
                    Dim parentControlPTsave As CloudStreet.WinForms.Security.PermissionType
                    Dim parentControlPTdisplay As CloudStreet.WinForms.Security.PermissionType
                    If IsDirty Then
                        parentControlPTsave = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        parentControlPTdisplay = CloudStreet.WinForms.Security.PermissionType.Disabled
                    Else
                        parentControlPTsave = CloudStreet.WinForms.Security.PermissionType.Enabled
                        parentControlPTdisplay = CloudStreet.WinForms.Security.PermissionType.Enabled
                    End If
                End If
                ' For example, if the data is dirty and has a client and title but no machine,
                ' Main_IsValid is False, so Save is Disabled even though there are changes.
                If IsDirty AndAlso IsValid Then .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Else .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                If IsDirty Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()
                ' Cancel is set Enabled on every refresh, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value, checked in the order priority,
        ''' client, title, then machine.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .ActionPriorityID Is Nothing Then Return False
                If .ClientID Is Nothing Then Return False
                If .IssueTitleTextBox.Value Is Nothing Then Return False
                If .MachineIDComboBox.SelectedValue Is Nothing Then Return False
            End With
            Return True
        End Function
        Protected Function GetState() As State
            ' No IssueID means a new issue (Add); otherwise it is an existing one (Edit). Exactly
            ' one flag is True.
            Dim state As New State(add:=_cfg.Fields.IssueID Is Nothing, edit:=_cfg.Fields.IssueID IsNot Nothing)
            Return state
        End Function
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Once the state changes, Save's permissions are reset and reapplied so the
                    ' button reflects the new state.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                       ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim IsParentEditSuccess As Boolean = True
            Dim IsChildEditsSuccess As Boolean = True
            Dim IsSaveSuccess As Boolean = False
            With _cfg.Fields
                ' Refuses to run unless Save is currently Enabled, which guards calls from Alt+S
                ' as well as from the button. A False from Main_PreSave stops before Main_Save is
                ' called.
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled) Then Exit Sub
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub
                IsParentEditSuccess = _cfg.DataBinder.Main_Save()
                If IsParentEditSuccess Then IsSaveSuccess = True
                ' With the defaults (close on save, no reset), a successful save sets DialogResult
                ' to OK and ends the dialog. Otherwise IsInitialised is cleared so that Refresh
                ' reloads the controls from the data binder.
                If (IsParentEditSuccess And IsChildEditsSuccess) Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
                ' Reset on save reloads the screen even when close on save is also set.
                If (IsParentEditSuccess And IsChildEditsSuccess) AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Setting DialogResult ends the modal dialog with Cancel. Nothing is saved on this
                ' path.
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            End With
        End Sub
    End Class
End Namespace
