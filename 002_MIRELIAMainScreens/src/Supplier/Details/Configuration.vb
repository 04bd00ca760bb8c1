' Runs the supplier details screen. Initialise creates the Fields, DataBinder, BusinessLogic,
' Controller and View helpers, each given this configuration so they share its state, then selects
' the default tab and initialises the view. ShowScreen clears cached screen, filter and grid data,
' then calls Refresh and sets initial control values before marking the screen initialised.
' Refresh rebinds controls when needed, runs the selected tab's grid and permission refresh, then
' updates the subtitle, state, focus and tab counts. A ScreenDataException or any other exception
' in Initialise or Refresh sets the abort-and-close state, which is then reported to the main form
' as a critical screen error.
Imports CloudStreet.WinForms.Constants.Screen.Datas
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports System.ComponentModel

Namespace Supplier.Details

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Fields "
    ''' <summary>
    ''' Helpers created in Initialise only while still Nothing, so later Initialise calls reuse
    ''' them; each receives this configuration in its constructor.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region
    ''' <summary>
    ''' False until ShowScreen finishes; while False, Refresh rebinds every control regardless of
    ''' the dirty flag or cache validity.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Raised only around the ContactLog filter rebuild in Refresh and lowered straight after it.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Reset by Initialise and set after the first ContactLog refresh; while False, each ContactLog
    ''' refresh rebuilds the tab filters.
    ''' </summary>
    Public Property ContactLogTab_IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters


#Region " Properties "

    ''' <summary>
    ''' Looks up the content panel by its id in the screen window; the focus helpers and
    ''' IsCancelButtonActive all work through it.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return (ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing))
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
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property
    ''' <summary>
    ''' Compares the content panel's focused control with the exact name "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Resets both initialised flags and any earlier abort state first, so a reused configuration
    ''' starts clean.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters) ' Sets the screen parameters and initialises all objects
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ContactLogTab_IsInitialised = False
      ClearAbortAndClose()
      ScreenTitle = "Supplier Details"
      Try
        ' Order matters: the Controller constructor attaches handlers to Fields and BusinessLogic,
        ' so both must exist before it is created.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Finally runs after either catch, so an abort recorded above is reported to the main form
        ' before returning.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions
      With Fields
        .InvoiceRegionNameTextBox.ControlPermissions.ApplyPermissionType
        .InvoiceRegionNameTextBox_Label.ControlPermissions.ApplyPermissionType
        .MainRegionNameTextBox.ControlPermissions.ApplyPermissionType
        .MainRegionNameTextBox_Label.ControlPermissions.ApplyPermissionType
        .SupplierNameTextBox.ControlPermissions.ApplyPermissionType
        .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType
        .SupplierNotesTextBox.ControlPermissions.ApplyPermissionType
        .SupplierNotesTextBox_Label.ControlPermissions.ApplyPermissionType
        .SupplierReferenceNumberTextBox.ControlPermissions.ApplyPermissionType
        .SupplierReferenceNumberTextBox_Label.ControlPermissions.ApplyPermissionType
        .TelephoneNumberTextBox.ControlPermissions.ApplyPermissionType
        .TelephoneNumberTextBox_Label.ControlPermissions.ApplyPermissionType
        .VATNumberTextBox.ControlPermissions.ApplyPermissionType
        .VATNumberTextBox_Label.ControlPermissions.ApplyPermissionType
        .InvoiceAddress1TextBox.ControlPermissions.ApplyPermissionType
        .InvoiceAddress1TextBox_Label.ControlPermissions.ApplyPermissionType
        .InvoiceAddress2TextBox.ControlPermissions.ApplyPermissionType
        .InvoiceAddress3TextBox.ControlPermissions.ApplyPermissionType
        .InvoiceCountyTextBox.ControlPermissions.ApplyPermissionType
        .InvoiceCountyTextBox_Label.ControlPermissions.ApplyPermissionType
        .InvoicePostcodeTextBox.ControlPermissions.ApplyPermissionType
        .InvoicePostcodeTextBox_Label.ControlPermissions.ApplyPermissionType
        .InvoiceTownTextBox.ControlPermissions.ApplyPermissionType
        .InvoiceTownTextBox_Label.ControlPermissions.ApplyPermissionType
        .MainAddress1TextBox.ControlPermissions.ApplyPermissionType
        .MainAddress1TextBox_Label.ControlPermissions.ApplyPermissionType
        .MainAddress2TextBox.ControlPermissions.ApplyPermissionType
        .MainAddress3TextBox.ControlPermissions.ApplyPermissionType
        .MainCountyTextBox.ControlPermissions.ApplyPermissionType
        .MainCountyTextBox_Label.ControlPermissions.ApplyPermissionType
        .MainPostcodeTextBox.ControlPermissions.ApplyPermissionType
        .MainPostcodeTextBox_Label.ControlPermissions.ApplyPermissionType
        .MainTownTextBox.ControlPermissions.ApplyPermissionType
        .MainTownTextBox_Label.ControlPermissions.ApplyPermissionType
        .DeleteButton.ControlPermissions.ApplyPermissionType
        .AddSupplierButton.ControlPermissions.ApplyPermissionType
        .Main_EditMainAddressButton.ControlPermissions.ApplyPermissionType
        .Main_EditInvoiceAddressButton.ControlPermissions.ApplyPermissionType
        .Contact_AddContactButton.ControlPermissions.ApplyPermissionType
        .ContactLog_AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType
        ' Tabs ..
        .MainTab.ControlPermissions.ApplyPermissionType
        .MainSaveButton.ControlPermissions.ApplyPermissionType
        .ContactTab.ControlPermissions.ApplyPermissionType
        .ContactSaveButton.ControlPermissions.ApplyPermissionType
        .ContactLogTab.ControlPermissions.ApplyPermissionType ' This sets the tab buttons permission
        .ContactLog_ContactIDFilterComboBox.ControlPermissions.ApplyPermissionType ' This sets the tab component permissions

      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Page is setup and all is ready to refresh the data into the controls (ie Columns created and fields made visible onto the screen)
      Fields.Tabs.SuspendDrawing
      ' Events are suppressed only while caches, the filter selection and both grids are cleared,
      ' and restored before Refresh so its changes run with events on.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = Nothing
      Fields.ContactLog_ContactIDFilterComboBox.SelectedValue = Nothing
      ContactGrid_DATA.CacheItem = Nothing
      Fields.ContactGrid.Clear
      ContactLogGrid_DATA.CacheItem = Nothing
      Fields.ContactLogGrid.Clear
      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False here, so this Refresh rebinds all controls; it becomes True
      ' only after initial values are set.
      Refresh
      DataBinder.SetControlInitialValues                               ' Complete the variables used in the refreshes that follow, setting any data field not already set
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      ' Called after cache is updated.
      ' Only the content part is being refreshed (e.g. tab screen) and not the top title area.
      Try
        Fields.Tabs.SuspendDrawing
        ' Controls rebind on first display, after edits flag the binder dirty, or when the cached
        ' screen data is no longer valid.
        If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then _dataBinder.RefreshControls
        IsContentShowing = True

        ' Tabs are matched by name; a selected tab other than these three skips the tab-specific
        ' work.
        Select Case Fields.Tabs.SelectedTab
          Case "Main"
              _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
          Case "Contact"
              If IsContentShowing Then _businessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
              _businessLogic.Contact_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
          Case "ContactLog"
            ' This next bit disables the Tab change/refresh from running the 'FilterTextbox change code' because the
            ' screen cache data needs to be set up before the 'RefreshData' code runs
            IsScreenTabFilterRefreshInProgress = True
            ' Filters are rebuilt on the first visit to the tab or when the cached filter data no
            ' longer matches the fields.
            If Not ContactLogTab_IsInitialised OrElse Not TAB_CONTACTLOG_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_ContactLogTab
            IsScreenTabFilterRefreshInProgress = False
            If IsContentShowing Then _businessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
            ContactLogTab_IsInitialised = True
        End Select

        ' Runs for every tab after the tab-specific work.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState
        SelectInitialControl()
        _businessLogic.ApplyTabCount
        ' Menu counts are refreshed only while the global flag asks for it.
        If APSV.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Drawing resumes even when the refresh fails part way.
        Fields.Tabs.ResumeDrawing
        If IsAbortAndClose Then
          ' On abort the dirty flag is cleared and Main tab permissions reapplied before the
          ' critical error is raised.
          DataBinder.IsDirty = False                                   ' Reset dirty bits.
          BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
          MainForm.ScreenCriticalError(Me, Nothing)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Guarded so tab navigation before Initialise creates Fields does nothing instead of failing.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' Falls back to the first tab-stop control in the content panel when BusinessLogic has set no
    ''' initial control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl() ' Initial control is set in buisness logic and this just has to be called here to focus on it
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Moves focus among tab-stop controls, including nested ones, wrapping past the last control
    ''' back to the first.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        ' When the first control is a NonMaskedTextBox, its selection is reset after focusing.
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

  End Class

End Namespace
