' Runs the Client Details screen: this configuration subclasses a base screen configuration and
' owns the Fields, DataBinder, BusinessLogic, Controller and View objects, each built with a
' reference back to it. Initialise creates them in a fixed order, because Controller reads Fields
' and BusinessLogic to hook control events to BusinessLogic handlers. ShowScreen clears cached
' screen, filter and grid data, calls Refresh, then pushes initial control values. Refresh rebinds
' data only when needed, refreshes whichever tab is selected, then updates the subtitle, state,
' focus and tab counts. Failures in Initialise and Refresh go through SetAbortAndClose and are
' reported with MainForm.ScreenCriticalError.
Namespace Client.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Becomes True only at the end of ShowScreen; while False, Refresh always rebinds the
    ''' controls.
    ''' </summary>
    Public Property IsInitialised As Boolean
    ''' <summary>
    ''' Raised by Refresh only while the ContactLog filters are rebuilt, so other code can tell a
    ''' filter change made by the refresh from one made by the user.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean
    ''' <summary>
    ''' Tracks whether the ContactLog tab has been refreshed since the last Initialise; while False,
    ''' Refresh rebuilds that tab's filters.
    ''' </summary>
    Public Property ContactLogTab_IsInitialised As Boolean
    ''' <summary>
    ''' Declared Overloads so this screen exposes its own SpawnParameters type in place of the base
    ''' member; Initialise assigns it from the interface argument.
    ''' </summary>
    Public Overloads Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' These four are created lazily in Initialise and kept across later Initialise calls, so a
    ''' reused screen keeps the same instances and event wiring.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Initialise resets the same flags again, so a reused instance starts each load uninitialised
    ''' either way.
    ''' </summary>
    Public Sub New()
        IsInitialised = False
        IsScreenTabFilterRefreshInProgress = False
        ContactLogTab_IsInitialised = False
    End Sub

    ''' <summary>
    ''' Declared without a type, so it is Object; the SelectNextControl and ActiveControl calls
    ''' below are made on whatever panel FindPanelById returns for the content panel id.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

    ''' <summary>
    ''' Casts the base _fields to this screen's Fields type. It is Nothing until Initialise has run,
    ''' which is why SelectNext and SelectPrevious test it.
    ''' </summary>
    Friend Overloads ReadOnly Property Fields As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Matches by control name only, so a focused control named "CancelButton" counts on any tab.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    '***** WINFORM SCREEN SUBCLASS OVERRIDES *****

#Region "Initialise"
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ContactLogTab_IsInitialised = False
        ' Clears any earlier abort so that the check in Finally reflects only this call.
        MyBase.ClearAbortAndClose()

        MyBase.ScreenTitle = "Client Details"

        Try

            ' Order matters: Controller's constructor reads Fields and BusinessLogic, so both must
            ' exist before it. View is created last, once everything it may use is in place.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' The default tab is chosen before the view is initialised.
            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs after either catch, so any abort set above is reported to the main form.
            If MyBase.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
#End Region

#Region "ApplyInitialPermissions"
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .ApplicationCodeTextBox.ControlPermissions.ApplyPermissionType()
            .ApplicationCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .BusinessCodeTextBox.ControlPermissions.ApplyPermissionType()
            .BusinessCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientNotesTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientReferenceNumberTextBox.ControlPermissions.ApplyPermissionType()
            .ClientReferenceNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceRegionNameTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceRegionNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsRepeatCustomerCheckBox.ControlPermissions.ApplyPermissionType()
            .IsRepeatCustomerCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .MainRegionNameTextBox.ControlPermissions.ApplyPermissionType()
            .MainRegionNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MaterialCodeTextBox.ControlPermissions.ApplyPermissionType()
            .MaterialCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NatureOfBusinessTextBox.ControlPermissions.ApplyPermissionType()
            .NatureOfBusinessTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NumberOfEmployeesTextBox.ControlPermissions.ApplyPermissionType()
            .NumberOfEmployeesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RelationshipContactUIDComboBox.ControlPermissions.ApplyPermissionType()
            .RelationshipContactUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TelephoneNumberTextBox.ControlPermissions.ApplyPermissionType()
            .TelephoneNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
            .VATNumberTextBox.ControlPermissions.ApplyPermissionType()
            .VATNumberTextBox_Label.ControlPermissions.ApplyPermissionType()

            .InvoiceAddress1TextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceAddress1TextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceAddress2TextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceAddress3TextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceCountyTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceCountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoicePostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .InvoicePostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceTownTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceTownTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainAddress1TextBox.ControlPermissions.ApplyPermissionType()
            .MainAddress1TextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainAddress2TextBox.ControlPermissions.ApplyPermissionType()
            .MainAddress3TextBox.ControlPermissions.ApplyPermissionType()
            .MainCountyTextBox.ControlPermissions.ApplyPermissionType()
            .MainCountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainPostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .MainPostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainTownTextBox.ControlPermissions.ApplyPermissionType()
            .MainTownTextBox_Label.ControlPermissions.ApplyPermissionType()

            .DeleteButton.ControlPermissions.ApplyPermissionType()
            .AddClientButton.ControlPermissions.ApplyPermissionType()
            .Main_EditMainAddressButton.ControlPermissions.ApplyPermissionType()
            .Main_EditInvoiceAddressButton.ControlPermissions.ApplyPermissionType()
            .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()
            .ContactLog_AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()

            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

            .ContactTab.ControlPermissions.ApplyPermissionType()
            .ContactSaveButton.ControlPermissions.ApplyPermissionType()

            .ContactLogTab.ControlPermissions.ApplyPermissionType()
            .ContactLog_ContactIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With


    End Sub
#End Region

#Region "ShowScreen"
    Public Overrides Sub ShowScreen()
        ' Refresh suspends drawing again and its Finally resumes it, so drawing stays suspended
        ' through the cache clearing below.
        Me.Fields.Tabs.SuspendDrawing()

        ' The global suppress flag is raised only while caches, the filter combo and both grids
        ' are cleared, and lowered again before Refresh.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        '' Clear cached items for initial load
        SCREENDATA.CacheItem = Nothing
        ' Nulling these cache items makes the first Refresh load fresh data rather than data left
        ' from a previous client.
        TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = Nothing
        Fields.ContactLog_ContactIDFilterComboBox.SelectedValue = Nothing

        SCREENDATA.RelationshipContactUIDComboBox_CACHEITEM = Nothing

        ContactGrid_DATA.CacheItem = Nothing
        Me.Fields.ContactGrid.Clear()
        ContactLogGrid_DATA.CacheItem = Nothing
        Me.Fields.ContactLogGrid.Clear()
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' MyClass calls this class's own Refresh even if a derived class overrides it.
        MyClass.Refresh()

        '' Set initial control values
        '' This calls "DataBinder_ControlValueChanged" for all data bound controls
        '' - please ensure code within "DataBinder_ControlValueChanged" can handle an initial "Nothing" value
        DataBinder.SetControlInitialValues()

        ' Set last, so every Refresh made during ShowScreen still takes the rebind path.
        IsInitialised = True
    End Sub
#End Region

#Region "Refresh"
    Public Overrides Sub Refresh()

        Try
            '' Suspend redraw while the screen changes
            Me.Fields.Tabs.SuspendDrawing()

            '' Refresh tab data on the ScreenDataCache
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
                _dataBinder.RefreshControls()
            End If

            ' Set just before the tab switch, so the Contact branch's IsContentShowing check
            ' always passes here.
            MyBase.IsContentShowing = True

            ' Tabs are matched by name string; any other selected tab skips tab-specific work but
            ' still gets the subtitle, state, focus and count updates below.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Main"
                    Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)


                Case "Contact"
                    If MyBase.IsContentShowing Then
                        '++ Refresh the Contact tab grid data ++
                        BusinessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
                    End If

                    BusinessLogic.Contact_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)

                Case "ContactLog"
                    '' SuspendDrawing called earlier

                    '' Improves performance
                    IsScreenTabFilterRefreshInProgress = True

                    '++ Refresh the screen filters (CheckedListBox, ComboBox etc.) to match the session filters ++
                    If ContactLogTab_IsInitialised = False OrElse TAB_CONTACTLOG_FILTER_DATA.IsValid(Me.Fields) = False Then
                        DataBinder.RefreshTabFilters_ContactLogTab()
                    End If

                    '' Improves performance
                    IsScreenTabFilterRefreshInProgress = False

                    '++ Refresh the ContactLogTab tab grid data with current search criteria and rows ++
                    If MyBase.IsContentShowing Then
                        BusinessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
                    End If

                    ' Later visits skip the filter rebuild unless the filter data becomes invalid.
                    ContactLogTab_IsInitialised = True

            End Select

            ' Subtitle is refreshed on every call, after any rebind above, so it reflects the
            ' current data.
            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

            '' Set activity button visibility
            BusinessLogic.RefreshState()

            '' Calling "SelectInitialControl" MORE THAN ONCE is OK AS we force focus each time it is selected.
            '' This is to overcome the problem when we are going from child screens back to here, the screen otherwise doesn't have the focus.
            SelectInitialControl()

            '' Apply tab counts
            BusinessLogic.ApplyTabCount()

            ' Menu counts are refreshed only when the application-level flag asks for it.
            If MIRELIA.Common.Helpers.APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()

            End If

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Always resumes drawing, matching the suspend at the top, even when an exception was
            ' caught.
            Me.Fields.Tabs.ResumeDrawing()
            ' On abort, the dirty flag is cleared and Main-tab permissions are reapplied before
            ' the main form is told about the error.
            If MyBase.IsAbortAndClose Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
#End Region

#Region "GetScreenView"
    ''' <summary>
    ''' _view is created only in Initialise, so the base must call Initialise before requesting the
    ''' layout.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function
#End Region

#Region "KeyDown"
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        ' All key handling is delegated to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "SelectNext"
    Public Overrides Sub SelectNext()

        '' Ensure Screen is not being disposed whilst tabbing occurs
        If (Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing) Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub
#End Region

#Region "SelectPrevious"
    Public Overrides Sub SelectPrevious()

        '' Ensure Screen is not being disposed whilst tabbing occurs
        If (Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing) Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub
#End Region

#Region "SelectInitialControl"
    ''' <summary>
    ''' Focus and Select are both called each time, so focus is forced back even when returning from
    ''' a child screen. Without an InitialControl, the first tab stop is chosen.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
#End Region

    '***** CUSTOM CONTROL SELECTION METHODS *****

#Region "SelectNextControl"
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves among tab-stop controls, including nested ones, and wraps from the last back to
        ' the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
#End Region

#Region "SelectFirstControl"
    Friend Sub SelectFirstControl()
        ' Starting from the panel itself with forward set selects the first tab stop inside it.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' Only the custom non-masked text box gets its selection reset after focusing; other
        ' controls are left as selected.
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub
#End Region


End Class

#Region "State"
    ''' <summary>
    ''' Immutable pair of flags. Read-only auto-properties can only be set through their _Add and
    ''' _Edit backing fields, which the constructor does.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub
    End Structure
#End Region

#Region "Controller"
''' <summary>
''' Wires every control event to its BusinessLogic handler in the constructor. Initialise creates a
''' Controller only when none exists, so each handler is added once per configuration. Both cancel
''' buttons share CancelButton_Click.
''' </summary>
Public Class Controller
    Sub New(config As Configuration)
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
            AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click
            AddHandler .Fields.Main_EditMainAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITMAINADDRESSBUTTON_Click
            AddHandler .Fields.Main_EditInvoiceAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITINVOICEADDRESSBUTTON_Click
            AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
            AddHandler .Fields.ContactLog_AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON_Click


            ' The contact grid reports button clicks, edits, row clicks and leaving the grid to
            ' separate handlers.
            AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
            AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
            AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
            AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
            AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
            AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick


            AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
            AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick
            ' The filter combo's value change goes to BusinessLogic; Refresh raises
            ' IsScreenTabFilterRefreshInProgress while it rebuilds these filters.
            AddHandler .Fields.ContactLog_ContactIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactLog_ContactIDFilterComboBox_SelectedValueChanged
            ' Each editable Main-tab field reports its changes so BusinessLogic can respond to
            ' edits; the checkbox uses ToggleStateChanged and the combo uses SelectedValueChanged
            ' instead of TextChanged.
            AddHandler .Fields.ApplicationCodeTextBox.TextChanged, AddressOf .BusinessLogic.ApplicationCodeTextBox_TextChanged
            AddHandler .Fields.BusinessCodeTextBox.TextChanged, AddressOf .BusinessLogic.BusinessCodeTextBox_TextChanged
            AddHandler .Fields.ClientNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientNameTextBox_TextChanged
            AddHandler .Fields.ClientNotesTextBox.TextChanged, AddressOf .BusinessLogic.ClientNotesTextBox_TextChanged
            AddHandler .Fields.ClientReferenceNumberTextBox.TextChanged, AddressOf .BusinessLogic.ClientReferenceNumberTextBox_TextChanged
            AddHandler .Fields.IsRepeatCustomerCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepeatCustomerCheckBox_ToggleStateChanged
            AddHandler .Fields.MaterialCodeTextBox.TextChanged, AddressOf .BusinessLogic.MaterialCodeTextBox_TextChanged
            AddHandler .Fields.NatureOfBusinessTextBox.TextChanged, AddressOf .BusinessLogic.NatureOfBusinessTextBox_TextChanged
            AddHandler .Fields.NumberOfEmployeesTextBox.TextChanged, AddressOf .BusinessLogic.NumberOfEmployeesTextBox_TextChanged
            AddHandler .Fields.RelationshipContactUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RelationshipContactUIDComboBox_SelectedValueChanged
            AddHandler .Fields.TelephoneNumberTextBox.TextChanged, AddressOf .BusinessLogic.TelephoneNumberTextBox_TextChanged
            AddHandler .Fields.VATNumberTextBox.TextChanged, AddressOf .BusinessLogic.VATNumberTextBox_TextChanged

        End With
    End Sub
End Class
#End Region

End Namespace
