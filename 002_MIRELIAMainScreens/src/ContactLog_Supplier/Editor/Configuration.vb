' Drives the supplier contact log dialog around one flag, IsInitialised, and the shared SCREENDATA
' cache. ShowScreen calls Refresh and only afterwards sets IsInitialised.
' DataBinder.RefreshControls reads that flag to decide whether to take the IDs from
' SpawnParameters. Its LoadScreenData throws ScreenDataException when the entry cannot be loaded
' as exactly one row, and Refresh turns that into an abort. WFSV.IsSuppressEvents is switched on
' around each bulk change of controls and cached lists.
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Dialog that adds or edits one contact log entry of a supplier. Initialise builds the
    ''' fields, data binder, business logic, controller and view once; Refresh reloads the entry.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        'Members
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'Properties
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Kept from Initialise; DataBinder reads its ContactLogID and SupplierID only while
        ''' IsInitialised is False.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Untyped, so it is Object and calls such as ActiveControl and SelectNextControl on it are
        ''' late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                ' Casts the inherited field to this namespace's Fields; the DataBinder reads and
                ' writes ContactLogID and SupplierID through it.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the focused control is named "CancelButton".
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        'Methods
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ' Cast before the Try, so a spawn object of another class throws InvalidCastException
            ' to the caller rather than aborting the screen.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Forces the next ShowScreen to clear the fields and reload the entry named by the new
            ' spawn parameters.
            IsInitialised = False
            ' Drops any abort left from an earlier run, so the Finally below reacts only to this
            ' call.
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 560
            ScreenTitle = "Supplier Contact Log"

            Try
                ' Existing parts of the screen are kept when the screen is initialised again. Controller must
                ' come after Fields and BusinessLogic because its constructor wires their events.
                ' Creating it only once keeps handlers from being added twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                ' GetScreenView depends on this view; if an earlier constructor throws, it stays
                ' Nothing.
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' Errors from a data load keep their type and user message; all others become
                ' ScreenUnhandledException.
                SetAbortAndClose(ex.ErrorType, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                ' Runs whether or not an exception occurred, so an abort set by either catch is
                ' reported here.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#Region "Permissions"
        ''' <summary>
        ''' Each control's permission type is applied alongside its label's; MainCancelButton is not
        ''' among them.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .ContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SubjectTextBox.ControlPermissions.ApplyPermissionType()
                .SubjectTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ActionDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ActionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .ActionByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .ActionByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
                .ActionPriorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CompletedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .CompletedDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .CompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompletedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_CompleteContactLogButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region

        Public Overrides Sub ShowScreen()
            ' The cached row and lists are cleared with events suppressed. Refresh then loads
            ' fresh data because IsInitialised is still False here.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ContactIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ActionByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = Nothing
            SCREENDATA.CompletedByUIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            ' Maps Enter to Save and Esc to Cancel on the dialog.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            ' Runs after Refresh, so it works on controls already filled from data.
            DataBinder.SetControlInitialValues()
            ' Set only after the first full refresh. From then on, Refresh keeps the current
            ' ContactLogID instead of taking it from the spawn parameters.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Reloads unless the screen is initialised, clean and valid. After a successful
                ' save, Main_Save sets IsDirty to False, so with valid data the controls stay as
                ' they are and keep the saved ContactLogID. With IsDirty True they are reloaded
                ' from the stored row, and RefreshControls sets IsDirty back to False.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso SCREENDATA.IsValid) Then
                    ' A load failure throws ScreenDataException from LoadScreenData, caught below;
                    ' RefreshControls' own Finally turns events back on.
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Permissions and state are reapplied on every Refresh, even when the controls
                ' were not reloaded.
                _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The main menu is rebuilt only when the application settings ask for menu counts.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' Only valid after Initialise has created the view.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Keyboard handling is delegated to the business logic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' A preset InitialControl wins; otherwise focus goes to the first tab stop.
            If InitialControl Is Nothing Then
                SelectFirstControl()
            Else
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Passes tabStopOnly, nested and wrap as True: only tab stops count, including those
            ' inside child containers, and the search wraps from last to first.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Using the form as the start control selects its first tab stop; if that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
