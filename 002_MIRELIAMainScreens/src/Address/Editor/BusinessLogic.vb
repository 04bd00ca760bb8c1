Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports Silos = MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Structures

Namespace Address.Editor
    ''' <summary>
    ''' Screen logic for the address editor. Each event handler routes any exception to
    ''' SetAbortAndClose, and its Finally block reports a critical error once the screen is flagged
    ''' to abort.
    ''' </summary>
    Public Class BusinessLogic
#Region "Member Variables"
        ''' <summary>
        ''' The screen configuration that is shared with DataBinder, Fields and Controller; every
        ''' handler reads the controls, the dirty flag and the abort flag through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, from GetState.
        ''' </summary>
        Private _currentState As State
#End Region
#Region "Constructors"
        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub
#End Region
#Region "Events"
        ''' <summary>
        ''' Returns the state from the last RefreshState call and does not recompute it, so after a
        ''' save changes AddressID it stays stale until Refresh calls RefreshState again.
        ''' </summary>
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
            Try
                With Me._cfg
                    ' F7 passes isForward False, so focus moves backwards;
                    ' Configuration.SelectNextControl passes wrap True, so it wraps at the ends.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        ' F12 highlights the Save button without checking its permission; only
                        ' Alt+S presses it.
                        .Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        ' Comparison binds tighter than And, so this reads as Alt held and S
                        ' pressed. The Enabled check means Alt+S does nothing while Save is
                        ' disabled, for example before any edit.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' The handler is called directly with Nothing for sender and e, which
                            ' it never reads; it checks the permission again itself.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' Closes the dialog with Cancel without saving, whatever the dirty
                            ' state.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex1 As ScreenDataException
                ' A ScreenDataException brings its own error type, parameter text and user
                ' message, so these are passed on as they are.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                ' Any other failure is recorded as ScreenUnhandledException, with the exception
                ' attached.
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' Runs after a clean run and after either catch, so a failure in either branch is
                ' reported once the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Any edit marks the address dirty before permissions are refreshed.
        ''' </summary>
        Public Sub Address1TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' The flag must be set before the refresh, because Main_RefreshControlPermissions
                ' reads IsDirty to enable Save. RefreshControls sets IsDirty back to False after
                ' loading, so values it loads do not count as edits.
                Me._cfg.DataBinder.IsDirty = True
                ' The interaction type is passed through, but Main_RefreshControlPermissions does
                ' not read it.
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as Address1TextBox_TextChanged; Controller wires each text box to its own
        ''' handler.
        ''' </summary>
        Public Sub Address2TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub Address3TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub TownTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub CountyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub PostcodeTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub CountryTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Me._cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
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
        ''' Save is available once the address is dirty; the map button only while the saved
        ''' address is on screen unchanged (it shows the saved postcode).
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                                                Optional gridName As String = Nothing)
            With Me._cfg.Fields
                ' Read once, so all three button rules below see the same value.
                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty

                ' Main_IsValid always returns True, so only the dirty flag decides. For example, a
                ' freshly loaded address gives Save Disabled and Map Enabled; typing one character
                ' gives Save Enabled, a Cancel caption and Map Disabled.
                If isDirty AndAlso Me.Main_IsValid() Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If Not isDirty Then
                    ' While nothing is edited the caption is reset. Once edited it reads Cancel,
                    ' because the button then closes and drops the edits.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always Enabled at the modal level, so Alt+C and Escape keep working.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                If isDirty Then
                    ' Map reads the postcode from the cached saved row, not from the text box, so
                    ' it is disabled while the typed values differ from the saved ones.
                    .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                Else
                    .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                End If
            End With
        End Sub
        ''' <summary>
        ''' Every line of an address may be left empty.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            ' Because this is always True, Save is gated only by dirtiness, Main_PreSave and the
            ' result of the data layer save.
            Return True
        End Function
#End Region
#Region "State"
        ''' <summary>
        ''' Add (the first argument) is True when there is no AddressID, which means a new address;
        ''' the second argument is True for an existing one.
        ''' </summary>
        Protected Function GetState() As State
            With Me._cfg.Fields
                Return New State(Not .AddressID.HasValue, .AddressID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' A new address has no saved postcode to show on a map.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The state must be computed first, because the Map rule below reads
                    ' _currentState.Add.
                    _currentState = Me.GetState()

                    ' Both state permissions are reset before the Map rule is applied again.
                    ' Without this, a Disabled set while the address was new would persist after a
                    ' save turns it into an existing address.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()
                    ' OrElse short-circuits. For a new address LoadScreenData sets the cache to
                    ' Nothing, so GetSingleValue is reached only when a row is loaded. An existing
                    ' row with no postcode also disables Map.
                    If _currentState.Add OrElse SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True) Is Nothing Then
                        .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Applies the combined permissions only after the state level has been set for
                    ' both buttons.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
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
#Region "Buttons"
        ''' <summary>
        ''' Saves only when Save is Enabled and PreSave passes, then closes with OK so the caller
        ''' reads the saved AddressID.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With Me._cfg.Fields
                ' Guards every route here: the Click event, Enter through the form's AcceptButton,
                ' and the direct call from Alt+S.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
                ' PreSave runs before Save. Either one returning False leaves the dialog open with
                ' the edits intact.
                If Not Me._cfg.DataBinder.Main_PreSave() Then Exit Sub
                If Not Me._cfg.DataBinder.Main_Save() Then Exit Sub

                ' IsCloseOnSave is True by default, so the normal path closes with OK and the
                ' caller reads Fields.AddressID.
                If Me._cfg.IsCloseOnSave Then
                    Me._cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not Me._cfg.IsResetOnSave Then
                    ' Stays open on the saved row. The saved ID is copied into SpawnParameters and
                    ' IsInitialised is cleared, so RefreshControls clears the fields and reloads
                    ' that ID. For example, a new address saved with return value 42 reloads row
                    ' 42, and Add becomes False.
                    Me._cfg.IsInitialised = False
                    Me._cfg.SpawnParameters.AddressID = .AddressID
                    Me._cfg.Refresh()
                Else
                    ' Reset on save leaves SpawnParameters unchanged, so the reload starts again
                    ' from the ID the screen was opened with; for a new address this is Nothing,
                    ' which gives empty fields.
                    Me._cfg.IsInitialised = False
                    Me._cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub

        ''' <summary>
        ''' Hands the map search of the saved postcode (the address row's POSTCODEURL) to the
        ''' program the system opens web addresses with.
        ''' </summary>
        Public Sub MAIN_EXTPOSTCODEMAPBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' Map is disabled for a new address, so the cache normally holds the loaded row
                ' when this runs. The URL column is read from that saved row.
                MainFormHelpers.ViewItem(SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Address.Fields.POSTCODEURL, True))
            Catch ex As Exception
                ' A failure here is logged and shown to the user, but it is not routed through
                ' SetAbortAndClose, so the screen stays open.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The map could not be opened: " & ex.Message)
            End Try
        End Sub
#End Region

    End Class

End Namespace
