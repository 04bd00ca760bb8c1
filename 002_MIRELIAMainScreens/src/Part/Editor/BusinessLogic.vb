' Drives the part editor dialog: it reacts to keystrokes and field edits, decides which toolbar
' buttons are enabled, and runs save, cancel and delete through the data binder held in the shared
' configuration. Edits to the part text boxes and the active check box mark the binder dirty, then
' call Main_RefreshControlPermissions, which combines that flag with Main_IsValid and the presence
' of PartID to set the save, cancel and delete buttons. RefreshState separately derives a State
' from PartID and OrderTypeID and applies state permissions to the save, delete and part code
' controls. The key, field and state handlers share one error pattern: a caught exception is
' recorded on the configuration, and a flagged abort is reported as a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Extensions
Imports MIRELIA.Common.Helpers.APSV
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Generated.Enums

Namespace Part.Editor
    ''' <summary>
    ''' Keeps no field values of its own beyond the configuration and the last computed State;
    ''' fields, permissions and the binder are all reached through _cfg.Fields and _cfg.DataBinder.
    ''' </summary>
    Public Class BusinessLogic
#Region "Member Variables"
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState and exposed through CurrentState, so it keeps its default
        ''' value until RefreshState first runs.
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
        ''' F7 and F8 call SelectNextControl from the active control with forward set to False and
        ''' True. F11 and F12 only highlight the cancel and save buttons. Alt+S and Alt+C run the
        ''' save or cancel handler, but only when that button's current permission is Enabled. Any
        ''' other key has no effect here.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try
                With Me._cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        Me._cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If Me._cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            Me._cfg.Fields.MainSaveButton.Select()
                            ' Nothing is passed for sender and e, which MainSaveButton_Click never
                            ' reads.
                            Me._cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        Me._cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If Me._cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            Me._cfg.Fields.MainCancelButton.Select()
                            Me._cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' This check runs whether or not this handler threw, so an abort already flagged
                ' on the configuration is also reported here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Shows the selected order type's name by fetching it through DataLayer.OrderType and
        ''' reading ORDERTYPENAME from the returned CacheItem. When OrderTypeID has no value, the
        ''' name box is cleared. Unlike the part field handlers, this does not mark the binder dirty
        ''' or refresh permissions.
        ''' </summary>
        Public Sub OrderTypeID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    If .OrderTypeID.HasValue Then
                        .OrderTypeNameTextBox.Value = CType(DataLayer.OrderType.Get(, .OrderTypeID), CacheItem).GetSingleValue(Of String)(OrderType.Fields.ORDERTYPENAME, True)
                    Else
                        .OrderTypeNameTextBox.Value = Nothing
                    End If
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Marks the record dirty and recomputes button permissions. The four part text box
        ''' handlers below follow the same two steps.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With Me._cfg.Fields
                    ' Dirty has to be set before the refresh, because
                    ' Main_RefreshControlPermissions reads IsDirty to decide whether save can be
                    ' enabled.
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Public Sub PartCodeTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Public Sub PartDetailsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Public Sub PartNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Public Sub PartRemarksTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
#End Region

#Region "Main Business Methods"
        ''' <summary>
        ''' Sets the modal permissions of the save, cancel and delete buttons from the binder's
        ''' dirty flag, Main_IsValid and PartID. For example, a new part with a name typed in is
        ''' dirty and valid. Save then becomes Enabled, and cancel shows the &amp;Cancel caption.
        ''' Delete stays Disabled because PartID has no value yet.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                                                Optional gridName As String = Nothing)

            Static _isDirty As Boolean
            Dim validMainSaveButtonPermission As PermissionType
            Dim invalidMainSaveButtonPermission As PermissionType

            With Me._cfg.Fields

                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                ' Check whether the business object is in a valid state.
                If Not Me.Main_IsValid() Then
                    isValid = False
                End If

                ' Handle field changes.
                If isDirty <> _isDirty Then
                    _isDirty = isDirty
                    If isDirty Then
                        validMainSaveButtonPermission = PermissionType.ReadOnly
                        invalidMainSaveButtonPermission = PermissionType.Disabled
                    Else
                        validMainSaveButtonPermission = PermissionType.Enabled
                        invalidMainSaveButtonPermission = PermissionType.Enabled
                    End If
                End If

                ' The save button is disabled unless the business object is dirty and also valid.
                If isDirty AndAlso
                isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                ' The cancel button will reset its caption if the business object is not dirty.
                If Not (isDirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is enabled whether or not the record is dirty or valid, so it always
                ' offers a way out of the dialog.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' The delete button will be disabled if the business object is not saved yet.
                If .PartID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With

        End Sub
        ''' <summary>
        ''' The only rule checked is that PartNameTextBox.Value is not Nothing. Code, details,
        ''' remarks, order type and the active flag do not affect validity, so any rule added here
        ''' directly changes when save can be enabled.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With Me._cfg.Fields

                ' Validate Part Name
                If .PartNameTextBox.Value Is Nothing Then
                    Return False
                End If

            End With

            Return True

        End Function
#End Region
#Region "State"

        ''' <summary>
        ''' The first two arguments are complements, both taken from whether PartID has a value. The
        ''' third is GeneralHelpers.ExactMatch of OrderTypeID against 2.
        ''' </summary>
        Protected Function GetState() As State

            Dim state As State
            With Me._cfg.Fields
                state = New State( _
                    Not (.PartID.HasValue), _
                    .PartID.HasValue, _
                    GeneralHelpers.ExactMatch(.OrderTypeID, 2))
            End With
            Return state

        End Function
        ''' <summary>
        ''' Recomputes and stores _currentState, then resets and reapplies state permissions. Save
        ''' and delete are reset and reapplied with no state-specific override. The part code box
        ''' may be made ReadOnly between its reset and its apply.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _currentState = Me.GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    ' Reset comes first so a ReadOnly permission set for an earlier state does not
                    ' linger after the order type changes. Apply must follow the override.
                    .PartCodeTextBox.ControlPermissions.ResetState()
                    ' The part code box is set to ReadOnly only in this state. Otherwise it keeps
                    ' its reset permission.
                    If _currentState.OrderTypeID_AncillaryEquipment Then
                        .PartCodeTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    .PartCodeTextBox.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
#End Region
#Region "Main Toolbar"
        ''' <summary>
        ''' Saves only when the save button's current permission is Enabled, which also guards the
        ''' Alt+S path. Main_PreSave can veto the save before anything is written. After a
        ''' successful Main_Save, IsCloseOnSave and IsResetOnSave choose one of three outcomes. A
        ''' failed save leaves the screen as it is.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

            Dim mainSuccess As Boolean = True
            ' Nothing in this method sets stateSuccess to False, so mainSuccess alone decides
            ' which branch runs.
            Dim stateSuccess As Boolean = True
            Dim validMainSaveButtonPermission As Boolean = False

            With Me._cfg.Fields

                If Me._cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                    Return
                End If

                ' Perform any pre-save actions.
                If Not Me._cfg.DataBinder.Main_PreSave Then
                    Return
                End If

                mainSuccess = Me._cfg.DataBinder.Main_Save()
                If mainSuccess Then
                    validMainSaveButtonPermission = True
                End If

                If mainSuccess And stateSuccess Then
                    ' Close-on-save takes priority: DialogResult OK is handed back, and neither
                    ' reload branch runs.
                    If Me._cfg.IsCloseOnSave Then
                        Me._cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not Me._cfg.IsResetOnSave Then
                        Me._cfg.IsInitialised = False
                        Me._cfg.SpawnParameters.PartID = .PartID
                        Me._cfg.Refresh()
                    End If
                End If

                ' Reset-on-save without close-on-save marks the screen uninitialised and refreshes
                ' without copying PartID into SpawnParameters, unlike the branch above.
                If mainSuccess And stateSuccess AndAlso
                Not Me._cfg.IsCloseOnSave AndAlso Me._cfg.IsResetOnSave Then
                    Me._cfg.IsInitialised = False
                    Me._cfg.Refresh()
                End If

            End With

        End Sub
        ''' <summary>
        ''' Sets DialogResult to Cancel at once, with no dirty check or confirmation, so pending
        ''' edits are not saved on this path.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            With Me._cfg.Fields

                ' Just close the dialog.
                Me._cfg.DialogForm.DialogResult = DialogResult.Cancel

            End With

        End Sub
        ''' <summary>
        ''' Asks for Yes/No confirmation. Only Yes calls DataBinder.Delete, and only a successful
        ''' delete sets DialogResult to OK. On No, or on a failed delete, this method does nothing
        ''' further.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)

            With Me._cfg.Fields

                Dim result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")
                If result = Windows.Forms.DialogResult.Yes Then
                    Dim mainSuccess As Boolean = False

                    mainSuccess = Me._cfg.DataBinder.Delete()

                    If mainSuccess Then
                        Me._cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If

            End With

        End Sub
#End Region

    End Class
End Namespace
