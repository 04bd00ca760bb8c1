Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.Details
''' <summary>
''' This is the configuration for the sales order details screen. Initialise creates the Fields,
''' CustomMethods, DataBinder, BusinessLogic, Controller and View helpers. ShowScreen clears the
''' cached data and performs the first Refresh. Refresh updates captions, permissions, state, tab
''' counts and status after data changes.
''' </summary>
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Private Variables"

    '===============================================================================
    '=  Class level variable declaration
    '===============================================================================
    Private _view As View
    Private _dataBinder As SalesOrder.Details.DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region "Public properties" '///////////////////////////////////////////////////////

    ''' <summary>
    ''' Property to state if the configuration has been initialised, This helps to buffer the 
    ''' screen from multiple initialisations 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsInitialised As Boolean = False

    ''' <summary>
    ''' Property to store passed in parameters
    '''	Note that this property is required because CacheItemException are passed around 
    '''	the framework and need to be setup in the constructor.
    '''	If a screen is therefore re-entrant, in other words a screen opens another 
    '''	screen of the same type, the Exception would not have access to the correct 
    '''	parameters because there is only one constructor.
    '''	It is for this reason that prior the call to LoadScreenDetails(), in
    '''	frmMain, the first line of code places these parameters in the base configutaion
    '''	SpawnParameters property. In that way, a re-entrant screen will thrown an
    '''	Exception with the correct parameters.
    ''' </summary>
    Public Shadows Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Property used to associate the CustomMethods , CustomMethodResult.Message is used 
    ''' when a problem is encountered and an abort/close is required
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

#End Region

#Region "Friend Properties" '///////////////////////////////////////////////////////

    ''' <summary>
    ''' This property is used to return the screen as a type object. This solves an issue 
    ''' that occurred with the use of Depend so this should not break other functionality.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Screen()
        Get
            ' No As clause is given, so this property is typed Object and calls such as
            ' Screen.ActiveControl are late-bound. The content panel is looked up again on every
            ' access rather than cached.
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

    '===============================================================================
    '=  Property used to return the class by the object type
    '===============================================================================
    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    '===============================================================================
    '=  Property used to return the class by the object type
    '===============================================================================
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Property used to return the Fields class by the object type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    '===============================================================================
    '=  Used to determine if the cancel button is the active button about to be clicked
    '===============================================================================
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' This compares by control name only and needs some control on the content panel to be
            ' active.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    '===============================================================================
    '=  CustomMethods property which will return the class by the object type
    '===============================================================================
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Initialise" '//////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Instantiates classes and calls Initialise() of each class
    ''' This method will be called each time the screen is opened
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        ' The cast sits outside the Try. A parameter object of another type raises
        ' InvalidCastException to the caller instead of going through SetAbortAndClose.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' This is reset on every open, so Refresh always rebinds the controls until ShowScreen has
        ' finished, whatever the binder's dirty state.
        IsInitialised = False

        ' Clearing the flag before the Try means the Finally check reacts only to a failure in
        ' this run. A flag left over from an earlier open would otherwise raise
        ' ScreenCriticalError again.
        ClearAbortAndClose()

        ScreenTitle = "Order Details"

        Try

            '===============================================================================
            '=  Instantiate classes
            '===============================================================================
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Each helper is created only on the first open and then reused on later opens. Every
            ' helper receives this configuration. Fields must exist before Fields.Tabs is used
            ' below.
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New SalesOrder.Details.DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)



            '===============================================================================
            '=  Call Initialise of each class 
            '===============================================================================
            _customMethods.Initialise()
            ' The default tab is selected after CustomMethods.Initialise and before the view
            ' initialises.
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As Common.Structures.ScreenDataException

            '===============================================================================
            '=  The required screen data was not available
            '===============================================================================
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            ' Any other exception is reported as ScreenUnhandledException, with the exception object passed
            ' on.
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)

        Finally

            ' Finally runs after success and after either Catch, but ScreenCriticalError is called
            ' only when one of the Catch blocks flagged an abort.
            If IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)

        End Try
    End Sub


#End Region

#Region "Apply Initial Permissions" '///////////////////////////////////////////////

    ''' <summary>
    ''' Applies the initial permissions for each of the controls in this screen. Initial
    ''' permissions are based on the security settings and configuration only, and do not
    ''' take into account any data on the screen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ApplyInitialPermissions()
        ' Each field and its label are applied separately, so a new field needs a line for the
        ' control and one for its label. Buttons and tabs are listed on their own.
        With Fields
            .ActualDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ActualDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .ActualExchangeReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ActualExchangeReturnDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CustomerOrderNoTextBox.ControlPermissions.ApplyPermissionType()
            .CustomerOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryTotalTextBox.ControlPermissions.ApplyPermissionType()
            .DeliveryTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DiscountPercentTextBox.ControlPermissions.ApplyPermissionType()
            .DiscountPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
            .GoodsTotalTextBox.ControlPermissions.ApplyPermissionType()
            .GoodsTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoicingInstructionsTextBox.ControlPermissions.ApplyPermissionType()
            .InvoicingInstructionsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsServiceExchangeCheckBox.ControlPermissions.ApplyPermissionType()
            .IsServiceExchangeCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .OrderDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
            .OrderDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
            .OrderNoTextBox.ControlPermissions.ApplyPermissionType()
            .OrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .OrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OrderTotalTextBox.ControlPermissions.ApplyPermissionType()
            .OrderTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OrderTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .OrderTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProfitTotalTextBox.ControlPermissions.ApplyPermissionType()
            .ProfitTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ScheduledDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .ScheduledExchangeReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ScheduledExchangeReturnDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .SpecialInstructionsTextBox.ControlPermissions.ApplyPermissionType()
            .SpecialInstructionsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierPriceTotalTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierPriceTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RequestedByContactIDComboBox.ControlPermissions.ApplyPermissionType()
            .RequestedByContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultEngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultEngineerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryOptionIDComboBox.ControlPermissions.ApplyPermissionType()
            .DeliveryOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .InstallationDateTextBox.ControlPermissions.ApplyPermissionType()
            .InstallationDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InstallationPackTextBox.ControlPermissions.ApplyPermissionType()
            .InstallationPackTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InstallationPackSentDateDatePicker.ControlPermissions.ApplyPermissionType()
            .InstallationPackSentDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .MachineControlSystemIDComboBox.ControlPermissions.ApplyPermissionType()
            .MachineControlSystemIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MachineCustomerPriceTextBox.ControlPermissions.ApplyPermissionType()
            .MachineCustomerPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MachineDiscountPercentTextBox.ControlPermissions.ApplyPermissionType()
            .MachineDiscountPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MachineRangeIDComboBox.ControlPermissions.ApplyPermissionType()
            .MachineRangeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MachineSupplierPriceTextBox.ControlPermissions.ApplyPermissionType()
            .MachineSupplierPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MazakPOTextBox.ControlPermissions.ApplyPermissionType()
            .MazakPOTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .SerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SpecificationDetailsTextBox.ControlPermissions.ApplyPermissionType()
            .SpecificationDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .WarrantyEndDateDatePicker.ControlPermissions.ApplyPermissionType()
            .WarrantyEndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .WarrantyPeriodTextBox.ControlPermissions.ApplyPermissionType()
            .WarrantyPeriodTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WarrantyStartDateDatePicker.ControlPermissions.ApplyPermissionType()
            .WarrantyStartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .MachineModelIDComboBox.ControlPermissions.ApplyPermissionType()
            .MachineModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SaleTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .SaleTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
            .CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
            .ConfirmSalesOrderButton.ControlPermissions.ApplyPermissionType()
            .IssueRequisitionButton.ControlPermissions.ApplyPermissionType()
            .IssueQuotationButton.ControlPermissions.ApplyPermissionType()
            .Machine_EditSupplierButton.ControlPermissions.ApplyPermissionType()
            .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MachineTab.ControlPermissions.ApplyPermissionType()
            .MachineSaveButton.ControlPermissions.ApplyPermissionType()
            .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()


        End With
    End Sub

#End Region 

#Region "Show Screen" '/////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Contains code that displays the required screen data for the screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub ShowScreen()
        '===============================================================================
        '=  Suspend drawing
        '===============================================================================
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the cache items and the grid are cleared, and are turned
        ' back on before Refresh rebinds the controls.
        WFSV.IsSuppressEvents = True

        '===============================================================================
        '=  Clear the screen data cache item
        '===============================================================================
        SCREENDATA.CacheItem = Nothing

        '===============================================================================
        '=  All combo boxes associated with cache data will be reset ,  the data required 
        '=  will be taken from the SCREEN DATA which was retrieved 
        '=  before the screen was opened.    
        '===============================================================================
        SCREENDATA.RequestedByContactIDComboBox_CACHEITEM = Nothing
        ' Each combo's cache item is cleared so its list is rebuilt from the SCREENDATA retrieved
        ' before the screen opened, not from a previous order.
        SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM = Nothing
        SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM = Nothing
        SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM = Nothing
        SCREENDATA.MachineRangeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.MachineModelIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SaleTypeIDComboBox_CACHEITEM = Nothing
        '===============================================================================
        '=  All grids data will be reset so the screen can take the data  required  
        '=  from the SCREEN DATA which was retrieved before the screen was opened
        '===============================================================================
        SalesOrderLineGrid_DATA.CacheItem = Nothing

        Fields.SalesOrderLineGrid.Clear()

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so this Refresh always runs RefreshControls.
        Refresh()

        '===============================================================================
        '=  Define the initial state of controls
        '===============================================================================
        DataBinder.SetControlInitialValues()

        ' This is set only after Refresh and SetControlInitialValues, so the Refresh call inside
        ' ShowScreen always counts as a first load. Later Refresh calls skip RefreshControls
        ' unless the binder is dirty or SCREENDATA is invalid.
        IsInitialised = True
    End Sub

#End Region

#Region "Refresh" '/////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Contains code that processes any data change on the screen. This in turn updates 
    ''' the states of controls on the screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub Refresh()
        Try

            '===============================================================================
            '=  Suspend drawing
            '===============================================================================
            Fields.Tabs.SuspendDrawing()

            '===============================================================================
            '=  If not initialised, or if data has changed, refresh the controls
            '===============================================================================
            If Not (IsInitialised AndAlso _dataBinder.IsDirty = False) OrElse
            Not SCREENDATA.IsValid() Then

                ' This runs in three cases: the screen is not yet initialised, the binder is
                ' dirty, or SCREENDATA reports itself invalid. An initialised, clean screen with
                ' valid data keeps its current control values.
                _dataBinder.RefreshControls()

            End If

            '===============================================================================
            '=  Set bool to denote that content is being shown for Refresh()
            '===============================================================================
            IsContentShowing = True


            '===============================================================================
            '=  Set the Button text depending on if the Order is confirmed 
            '===============================================================================
            Fields.ConfirmSalesOrderButton.Caption = "Confirm Order"

            ' The caption is reset to its default on every refresh before the override. If
            ' IsConfirmed becomes False, the button reverts instead of keeping the confirmed text.
            If Fields.IsConfirmed Then
                Fields.ConfirmSalesOrderButton.Caption = "Unconfirm &Order"
            End If

            '===============================================================================
            '=  Set the Button text depending on if the Sales Order is an Ancillary
            '===============================================================================
            Fields.SalesOrderLine_AddSalesOrderLineButton.Caption = "Add Spare Part"

            ' This uses the same reset-then-override pattern as the confirm button, driven by
            ' IsAncillary.
            If Fields.IsAncillary Then
                Fields.SalesOrderLine_AddSalesOrderLineButton.Caption = "A&dd Ancillary Equipment"
            End If

            ' Only the selected tab's permissions or grids are refreshed here. The tab names are
            ' matched as strings and must equal the tab ids used by Fields.Tabs.
            Select Case Fields.Tabs.SelectedTab
                Case "Main" : _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
                Case "Machine" : _businessLogic.Machine_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
                Case "SalesOrderLine" : If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)
            End Select


            '===============================================================================
            '=  If the screen has a Header Panel, Title or SubTitle Labels, 
            '=  they should be populated here 
            '===============================================================================
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            ' Focus is placed after RefreshState, so the selection works against the control
            ' states that call leaves behind.
            SelectInitialControl()

            _businessLogic.ApplyTabCount()

            _businessLogic.ApplyTrafficLight()

            ' Menu item counts are refreshed only when the APSV flag asks for it.
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException keeps its own error type, parameter text and user message.
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is reported as ScreenUnhandledException, with the exception object passed
            ' on.
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            '===============================================================================
            '=  Resume drawing
            '===============================================================================
            Fields.Tabs.ResumeDrawing()

            ' On abort, IsDirty is cleared first so that no later save attempt sees pending
            ' changes. Main tab permissions are then reapplied with the Initial interaction type,
            ' whichever tab is selected, before the critical error is raised.
            If IsAbortAndClose Then
                '===============================================================================
                '=  Reset the Data Binder to prevent issues when any other attempts to save
                '===============================================================================
                DataBinder.IsDirty = False

                '===============================================================================
                '=  Make sure controls are disabled to prevent further actions
                '===============================================================================
                BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)

                MainForm.ScreenCriticalError(Me)

            End If

        End Try
    End Sub
#End Region

#Region "Screen Accessors" '////////////////////////////////////////////////////////

    ''' <summary>
    ''' Returns the View Object Variable
    ''' </summary>
    ''' <returns>View Variable _view</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
        ' The layout panel shown for this screen comes from the View.
        Return _view.createScreen
    End Function

    ''' <summary>
    ''' Remove focus from KeyDownControl and calls the KeyDown method
    ''' on the BusinessLogic helper method. The KeyDown method should
    ''' then implement specific triggers for SHIFT+F11 (Views Menu)
    ''' </summary>
    ''' <param name="key">
    ''' KeyEventArgs passed from MainForm via ContentPanel
    ''' </param>
    ''' <remarks></remarks>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' Key handling is delegated entirely to BusinessLogic.KeyDown.
        _businessLogic.KeyDown(key)

    End Sub
#End Region

#Region "Screen Navigation" '////////////////////////////////////////////////////////

    Public Overrides Sub SelectNext()
        ' Navigation does nothing until Fields and its Tabs exist.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

        Fields.Tabs.SelectNext()

    End Sub


    Public Overrides Sub SelectPrevious()
        ' Navigation does nothing until Fields and its Tabs exist.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub
        Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' When no initial control is set, focus falls back to the first tab-stop control on the
        ' content panel.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap:=True, moving past the last tab stop goes back to the first. With
        ' nested:=True, controls inside child containers are included.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' The panel itself is passed as the starting control, so the search begins at its first
        ' tab-stop child.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' Only a NonMaskedTextBox gets ResetSelection when it receives initial focus. Other
        ' control types keep their default selection.
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
