' Sets up the Sales Order Line editor dialog and connects its parts. Initialise builds the
' screen's collaborators in a fixed order: Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and then View. Each one gets this configuration, so they share state through its
' Friend properties. ShowScreen clears cached screen data, calls Refresh, binds the dialog's
' accept and cancel buttons and sets initial values, and only then marks the screen initialised.
' Refresh runs PostInitialise only while IsInitialised is still False. Any exception in Initialise
' or Refresh ends in SetAbortAndClose and a critical error report to MainForm, while Controller
' connects control events to BusinessLogic handlers.
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace SalesOrderLine.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is created once in Initialise and kept afterwards, because it is only
    ''' built while this field is still Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Stays False from Initialise until ShowScreen finishes, and while it is False every Refresh
    ''' rebinds the controls and runs PostInitialise.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the result of the last PostInitialise call; a result with a message is rethrown as a
    ''' ScreenDataException so that Refresh aborts the screen.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' DialogForm is returned typed as Object, so calls made through Screen, such as ActiveControl
    ''' and SelectNextControl, are resolved late at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton"; it compares
            ' names, not control instances.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ' --------------------------------------------------------------------------------------------------------------
    ' THESE MUST BE PUBLIC or cannot be called from the Cloudstreet object (when instantiated)
    ' --------------------------------------------------------------------------------------------------------------

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Resetting the flag here makes the next Refresh rebind the controls and run
        ' PostInitialise again, even after an earlier show.
        Me.IsInitialised = False

        ' Clears any abort recorded by an earlier call, so the check in Finally reflects only this
        ' run.
        ClearAbortAndClose()

        ' REQUIRED STANDARD (CANNOT OVERRIDE)
        ' ===================================
        DialogWidth = 620
        DialogHeight = 458

        ScreenTitle = "Sales Order Line"

        Try

            ' A repeated Initialise keeps the existing instances, so their event wiring from
            ' Controller is not attached a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)             ' Must be FIRST so that all UI FIELDS inherit their parent configuration instances
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me) ' Must be AFTER business logic instantiation as controller calls methods on it
            ' View is built last, after every collaborator it may reach through the configuration
            ' already exists.
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()                                     ' Always do BEFORE PostInitialise 

        Catch sdex As Common.Structures.ScreenDataException
            ' A ScreenDataException already carries its error type, parameter text and user
            ' message, and these are passed on unchanged.
            SetAbortAndClose(sdex.ErrorType, sdex.Message, , sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            ' Any other failure is recorded as ScreenUnhandledException, with the exception itself
            ' attached.
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)

        Finally
            ' Finally runs after either catch, so a recorded abort always reaches
            ' MainForm.ScreenCriticalError.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        ' Applies the permission type to each editable control and its label, including the
        ' selector buttons and the save and delete buttons.
        With Fields

            .CustomerLinePriceTextBox.ControlPermissions.ApplyPermissionType()
            .CustomerLinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CustomerUnitPriceTextBox.ControlPermissions.ApplyPermissionType()
            .CustomerUnitPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryOptionIDComboBox.ControlPermissions.ApplyPermissionType()
            .DeliveryOptionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .QuantityTextBox.ControlPermissions.ApplyPermissionType()
            .QuantityTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .SupplierLinePriceTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierLinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierUnitPriceTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierUnitPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MachineIDComboBox.ControlPermissions.ApplyPermissionType()
            .MachineIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PartIDSelector.ControlPermissions.ApplyPermissionType()
            .PartIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .PartIDSelector_Button.ControlPermissions.ApplyPermissionType()

            .Main_EditPartButton.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Event suppression is switched on only while the three cached items are cleared, and
        ' switched off again before Refresh so that later binding raises events normally.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM = Nothing
        SCREENDATA.MachineIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so this Refresh always rebinds controls and
        ' runs PostInitialise on first show.
        Refresh()

        With DialogForm
            ' In WinForms, pressing Enter clicks the AcceptButton and pressing Escape clicks the
            ' CancelButton, so both keys go through the same handlers as the buttons.
            .AcceptButton = Fields.MainSaveButton.ButtonControl
            .CancelButton = Fields.MainCancelButton.ButtonControl
        End With

        DataBinder.SetControlInitialValues()
        ' Set only after initial values are in place, so later Refresh calls can skip rebinding
        ' when nothing has changed.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Rebinds when the screen is not yet initialised, when the binder is dirty, or when
            ' SCREENDATA is invalid. For example, with IsInitialised True, IsDirty False and
            ' IsValid True, the test is False and the controls keep their current values.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()                                       ' REQUIRES Fields HAS been instantiated!!
            End If

            IsContentShowing = True

            If Not IsInitialised Then

                ' Runs only on the first Refresh after Initialise; a returned message is thrown
                ' and handled by the catch blocks below as an abort.
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                End If

            End If

            ' Permissions and state are recalculated on every refresh, before focus is chosen, so
            ' the initial selection can take account of the updated controls.
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
            _businessLogic.RefreshState()

            SelectInitialControl()

            ' Menu counts on the main form are refreshed only when the APSV setting asks for it.
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch sdex As Common.Structures.ScreenDataException
            SetAbortAndClose(sdex.ErrorType, sdex.Message, , sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        ' The layout is built entirely by View, which was created during Initialise.
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' The KeyDown handler method will be used to implement ENTER, TAB, ESC values and catch
    ''' KeyDown events (E.Key), Cancelling the Key (E.SuppressKeyPress = True)
    ''' </summary>
    ''' <param name="key"></param>
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        ' All key handling is delegated to BusinessLogic, which receives the event arguments and
        ' can suppress the key there.
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' ---------------------------------------------------------------------------------------------------------
        ' IF you want to select a non-standard control different from the first control on the tab order
        ' set the INITIAL CONTROL to be selected.
        '
        ' IF NO initial control has been set - simply change the Tab Order and the first control
        ' on the Tab Order (tab order = 0) will be selected
        ' ---------------------------------------------------------------------------------------------------------

        If InitialControl IsNot Nothing Then
            ' Focus moves input to the chosen control, and Select also makes it the active control
            ' of its container.
            InitialControl.Focus()
            InitialControl.Select()
        Else

            SelectFirstControl()                        ' SELECT FIRST CONTROL ON SCREEN

        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Steps forward or backward from the given control through tab-stop controls only,
        ' entering nested containers and wrapping around at either end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)           ' USES TABSTOP ONLY
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself and moving forward selects the first tab-stop control in
        ' tab order. A NonMaskedTextBox landed on this way then has ResetSelection applied.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class

''' <summary>
''' Five flags that are fixed at construction; its properties are read-only, so a State never
''' changes afterwards.
''' </summary>
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoMachineID As Boolean
    Public ReadOnly Property HasSalesOrderLine As Boolean
    Public ReadOnly Property IsConfirmedOrder As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, HasNoMachineID As Boolean, HasSalesOrderLine As Boolean, IsConfirmedOrder As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoMachineID = HasNoMachineID
        Me.HasSalesOrderLine = HasSalesOrderLine
        Me.IsConfirmedOrder = IsConfirmedOrder
    End Sub

End Structure

''' <summary>
''' Holds no state of its own; its only job happens in the constructor.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Adds the eventhandlers with methods found in the business logic layer.
    ''' </summary>
    Public Sub New(config As Configuration)
        ' Text boxes get both TextChanged and Validated handlers, combo boxes get
        ' SelectedValueChanged, and selectors get TextChanged plus a Click handler on their
        ' button. No handler is removed here, so building a second Controller on the same Fields
        ' would attach each handler twice.
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_EditPartButton.Click, AddressOf .BusinessLogic.MAIN_EDITPARTBUTTON_Click

            AddHandler .Fields.CustomerUnitPriceTextBox.TextChanged, AddressOf .BusinessLogic.CustomerUnitPriceTextBox_TextChanged
            AddHandler .Fields.CustomerUnitPriceTextBox.Validated, AddressOf .BusinessLogic.CustomerUnitPriceTextBox_Validated

            AddHandler .Fields.DeliveryOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryOptionIDComboBox_SelectedValueChanged

            AddHandler .Fields.QuantityTextBox.TextChanged, AddressOf .BusinessLogic.QuantityTextBox_TextChanged
            AddHandler .Fields.QuantityTextBox.Validated, AddressOf .BusinessLogic.QuantityTextBox_Validated

            AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
            AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click

            AddHandler .Fields.SupplierUnitPriceTextBox.TextChanged, AddressOf .BusinessLogic.SupplierUnitPriceTextBox_TextChanged
            AddHandler .Fields.SupplierUnitPriceTextBox.Validated, AddressOf .BusinessLogic.SupplierUnitPriceTextBox_Validated

            AddHandler .Fields.MachineIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDComboBox_SelectedValueChanged

            AddHandler .Fields.PartIDSelector.TextChanged, AddressOf .BusinessLogic.PartIDSelector_TextChanged
            AddHandler .Fields.PartIDSelector_Button.Click, AddressOf .BusinessLogic.PartIDSelectorButton_Click
        End With
    End Sub

End Class
End Namespace
