' Drives a dialog that edits one sales order line: it reacts to control events, fills in dependent
' values, and decides which controls are enabled, read-only or disabled. All state lives in the
' shared Configuration: its Fields hold values and controls, its DataBinder owns the dirty flag,
' save and delete, and its CustomMethods recalculate prices. Choosing a sales order fills the
' client and order type, and the client fills the machine list. The machine gives the model, and a
' change of model or order type clears the chosen part, because the part selector is filtered by
' both. Field changes mark the screen dirty and call Main_RefreshControlPermissions for Save,
' Cancel and Delete, while RefreshState builds a State snapshot and makes controls read-only for
' confirmed orders. Most handlers record failures with SetAbortAndClose and report them through
' MainForm.ScreenCriticalError in their Finally block.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports MIRELIA.Main.Classes
Imports MIRELIA.Common.Enums
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls

Namespace SalesOrderLine.Editor

''' <summary>
''' Handlers call one another directly rather than waiting for control events. The selector buttons
''' call the TextChanged handlers, and the machine combo calls MachineModelID_TextChanged. This way
''' a value written in code still runs the dependent logic.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, fixed at construction. It gives every handler access to Fields,
    ''' DataBinder, CustomMethods, the dialog form and the abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced by RefreshState each time it runs and exposed read-only through CurrentState.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "UI Event Handlers - Buttons"

    ''' <summary>
    ''' Reopens the part selector on the current part and order type, and applies a new pick only
    ''' when the line already has both a machine model and an order type. Unlike most handlers here
    ''' it has no Try/Catch, so an exception reaches whoever raised the click.
    ''' </summary>
    Public Sub MAIN_EDITPARTBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            Dim partSelectorResult As ScreenResult = _
                CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Part.Selector.Configuration), _
                    New Part.Selector.SpawnParameters With {
                    .Main_OrderTypeID = _cfg.Fields.OrderTypeID,
                    .PartID = _cfg.Fields.PartID
        })
            Dim partSelectorFields As Part.Selector.Fields = partSelectorResult.Fields

            If partSelectorResult.Result <> DialogResult.Cancel Then
                ' Example: model 7 and order type 2 means the picked part is applied. If either is
                ' missing, the pick is dropped and the part selector button is set read-only.
                If .MachineModelID.HasValue And .OrderTypeID.HasValue Then
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    .PartID = partSelectorFields.PartID
                    ' The DataBinder refreshes the selector's display text from the new PartID,
                    ' because only the ID was copied from the dialog.
                    _cfg.DataBinder.PartIDSelector_SetDisplayValue()
                    ' Calling the part change handler runs the same dirty and permission update a
                    ' user edit would. The two lines below then repeat that update explicitly.
                    _cfg.BusinessLogic.PartIDSelector_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing)
                Else
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
            End If


        End With
    End Sub

#End Region

#Region "UI Event Handlers - KeyDown"
    ''' <summary>
    ''' Keyboard shortcuts for the editor; each matched key exits at once, so only one action runs
    ''' per key press.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                ' F7 moves focus to the previous control and F8 to the next, starting from the
                ' screen's active control.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                End If

                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                End If


                ' F12 and F11 only highlight Save and Cancel; Alt+S and Alt+C actually run them.
                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.S Then
                    With _cfg
                        ' The shortcut acts only when the button's current permission is Enabled,
                        ' so a key press cannot save when the button is unavailable.
                        ' MainSaveButton_Click repeats the same check.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End With
                    Exit Sub
                End If

                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    With _cfg
                        ' Cancel is guarded the same way before it closes the dialog with
                        ' DialogResult.Cancel.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End With
                    Exit Sub
                End If

            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type and user message, which are passed
            ' on; any other exception is recorded as an unhandled screen exception.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            ' Runs after either catch, so the screen's critical-error path starts whenever an
            ' abort was recorded.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region

#Region "UI Event Handlers - Selector Controls (Firing UI Events)"

    ''' <summary>
    ''' Opens the supplier selector with no preselection and copies back both the ID and the display
    ''' name.
    ''' </summary>
    Public Sub SupplierIDSelectorButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim selectorResult As ScreenResult = _
                MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), _
                    New Supplier.Selector.SpawnParameters With {
                    .SupplierID = Nothing
        })
            Dim selectorFields As Supplier.Selector.Fields = selectorResult.Fields

            If selectorResult.Result <> DialogResult.Cancel Then
                Dim origValue = .SupplierID
                ' Events are suppressed while the ID and display text are written. The change is
                ' then handled once, by the explicit call below, instead of by whatever the text
                ' write would raise.
                WFSV.IsSuppressEvents = True
                .SupplierID = selectorFields.SupplierID
                .SupplierIDSelector.Value = selectorFields.SupplierName
                WFSV.IsSuppressEvents = False
                ' A plain <> on two nullable values gives Nothing when either side is Nothing,
                ' which If treats as False. The two extra tests catch a change to or from no
                ' supplier. Example: Nothing to 12 passes through the second test; Nothing to
                ' Nothing passes none, so nothing is marked dirty.
                If origValue <> .SupplierID OrElse (Not origValue.HasValue AndAlso .SupplierID.HasValue) OrElse (origValue.HasValue AndAlso Not .SupplierID.HasValue) Then
                    _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
                End If
            End If

        End With

    End Sub

    Public Sub PartIDSelectorButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Spawns the part selector filtered by the line's machine model and order type.
            ' Main_IsActive is True only for a new line, one with no SalesOrderLineID yet.
            Dim selectorResult As ScreenResult = _
                MainForm.OpenDialog(GetType(Part.Selector.Configuration), _
                    New Part.Selector.SpawnParameters With {
                    .Main_IsActive = _cfg.Fields.SalesOrderLineID Is Nothing,
                    .Main_MachineModelID = _cfg.Fields.MachineModelID,
                    .Main_OrderTypeID = _cfg.Fields.OrderTypeID,
                    .PartID = Nothing
        })
            Dim selectorFields As Part.Selector.Fields = selectorResult.Fields

            If selectorResult.Result <> DialogResult.Cancel Then
                Dim origValue = .PartID
                ' Same suppress, write, unsuppress sequence as the supplier selector.
                ' PartNameAndCode becomes the visible text while PartID holds the key.
                WFSV.IsSuppressEvents = True
                .PartID = selectorFields.PartID
                .PartIDSelector.Value = selectorFields.PartNameAndCode
                WFSV.IsSuppressEvents = False
                ' Same nullable change test as for the supplier, so reselecting the same part
                ' leaves the screen clean.
                If origValue <> .PartID OrElse (Not origValue.HasValue AndAlso .PartID.HasValue) OrElse (origValue.HasValue AndAlso Not .PartID.HasValue) Then
                    _cfg.BusinessLogic.PartIDSelector_TextChanged(sender, e)
                End If
            End If

        End With

    End Sub

#End Region

#Region "UI Event Handlers - Fields"

    ''' <summary>
    ''' Pulls client, order type and the has-line flag from the selected sales order and cascades
    ''' each one. A cleared sales order sets client and order type to Nothing and the flag to False.
    ''' </summary>
    Public Sub SalesOrderID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .SalesOrderID IsNot Nothing Then
                    ' Each of the three values comes from its own SalesOrder.Get call on the same
                    ' ID.
                    .ClientID = APSV.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(MIRELIA.Common.DAL.Silos.SalesOrder.Fields.CLIENTID)
                Else
                    .ClientID = Nothing
                End If
                ' Must follow the ClientID assignment, because the client handler reloads the
                ' machine list from the new client.
                ClientID_TextChanged(sender, e)

                If .SalesOrderID IsNot Nothing Then
                    .OrderTypeID = APSV.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(MIRELIA.Common.DAL.Silos.SalesOrder.Fields.ORDERTYPEID)
                Else
                    .OrderTypeID = Nothing
                End If
                ' The order type handler clears the part once the screen is initialised and
                ' re-evaluates whether the part button is usable.
                OrderTypeID_TextChanged(sender, e)

                If .SalesOrderID IsNot Nothing Then
                    ' Read only here and in GetState, where it makes the machine combo read-only;
                    ' no handler runs for it.
                    .HasSalesOrderLine = APSV.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(MIRELIA.Common.DAL.Silos.SalesOrder.Fields.HASSALESORDERLINE)
                Else
                    .HasSalesOrderLine = False
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Like the other plain field handlers below, it only marks the screen dirty and recomputes
    ''' Save, Cancel and Delete; price recalculation happens in the Validated handlers.
    ''' </summary>
    Public Sub CustomerUnitPriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub DeliveryOptionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub QuantityTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub SupplierIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub SupplierUnitPriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the machine list for the current client, or makes the combo read-only when there is
    ''' no client.
    ''' </summary>
    Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The machine choice is cleared before reloading, because a machine from the
                ' previous client's list may not belong to the new one.
                .MachineIDComboBox.SelectedValue = Nothing
                If .ClientID IsNot Nothing Then
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' The list is stored in SCREENDATA.MachineIDComboBox_CACHEITEM; it is filtered
                    ' by ClientID, with the second argument True.
                    SCREENDATA.MachineIDComboBox_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, True, Nothing, Nothing)
                    ' A failed lookup becomes a ScreenDataException, which the catch below turns
                    ' into an abort and close.
                    If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM)
                    Else
                        ' Events are suppressed while the combo is filled, so loading items does
                        ' not run the selection handler.
                        WFSV.IsSuppressEvents = True
                        .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                        WFSV.IsSuppressEvents = False
                    End If
                Else
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Order type and machine model together decide which parts are valid, so a change to either
    ''' drops the current part.
    ''' </summary>
    Public Sub OrderTypeID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Only after initialisation, so loading an existing line does not wipe the part it
                ' was saved with.
                If _cfg.IsInitialised Then
                    .PartID = Nothing
                    _cfg.Fields.PartIDSelector.Value = Nothing
                End If
                ' The part button is Enabled only when both values are present. For example, model
                ' 5 with no order type leaves it ReadOnly.
                If .MachineModelID.HasValue And .OrderTypeID.HasValue Then
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#Region "ComboBox Selectors"

    ''' <summary>
    ''' Derives the machine model from the selected machine, then clears the part, marks the screen
    ''' dirty and refreshes both permission layers.
    ''' </summary>
    Public Sub MachineIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .MachineIDComboBox.SelectedValue IsNot Nothing Then
                    ' Looks the machine up by ID, with no client filter, and reads its model.
                    .MachineModelID = APSV.DataLayer.Machine_SimpleList.Get(Nothing, False, .MachineIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Machine_SimpleList.Fields.MACHINEMODELID)
                Else
                    .MachineModelID = Nothing
                End If
                ' Called directly so the part is cleared and the part button re-evaluated for the
                ' new model.
                MachineModelID_TextChanged(sender, e)


                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
                ' RefreshState is needed here because whether a machine is chosen changes State,
                ' which controls the Edit Part button.
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same rule as OrderTypeID_TextChanged, triggered from the model side.
    ''' </summary>
    Public Sub MachineModelID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.IsInitialised Then
                    .PartID = Nothing
                    _cfg.Fields.PartIDSelector.Value = Nothing
                End If
                If .MachineModelID.HasValue And .OrderTypeID.HasValue Then
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Selector Controls"

    ''' <summary>
    ''' Runs after either part selector changes the part, marking the line dirty so Save can become
    ''' available.
    ''' </summary>
    Public Sub PartIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region

#Region "TextBoxes - Calc Control Updates"
    ''' <summary>
    ''' Recalculates prices only when the text really differs from its last accepted value, so
    ''' leaving the box unchanged does nothing.
    ''' </summary>
    Public Sub CustomerUnitPriceTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .CustomerUnitPriceTextBox.HasTextChanged Then
                    'NB: Don's use re-entrantFlag because multiple pricing fields can be set simultaneously with causing endless loop. 
                    _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(sender, e)
                    ' An exception result from the price routine aborts the screen through the
                    ' catch below; a plain message is shown, and the edit still stands.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    ' Resets the remembered text to the current value, so the next Validated
                    ' without a new edit skips the recalculation.
                    .CustomerUnitPriceTextBox.ResetPrevText()
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub QuantityTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same pattern as the customer price: quantity edits feed the same
                ' InitialisePriceFields routine.
                If .QuantityTextBox.HasTextChanged Then
                    'NB: Don's use re-entrantFlag because multiple pricing fields can be set simultaneously with causing endless loop. 
                    _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    .QuantityTextBox.ResetPrevText()
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub SupplierUnitPriceTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Same pattern for the supplier price, using the same recalculation entry point.
                If .SupplierUnitPriceTextBox.HasTextChanged Then
                    'NB: Don's use re-entrantFlag because multiple pricing fields can be set simultaneously with causing endless loop. 
                    _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    .SupplierUnitPriceTextBox.ResetPrevText()
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region

#End Region

#Region "UI Event Handlers - State"

    ''' <summary>
    ''' Sets the modal permission layer for Save, Cancel and Delete from the dirty flag,
    ''' Main_IsValid and whether the line exists. RefreshState separately writes the state layer of
    ''' the same buttons. The parameters are not read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        'NB: must run this first!
        Static isDirtyLast As Boolean
        With _cfg.Fields
            'Setup - IsDirty
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty


            ' Validity is recomputed on every call rather than cached, so it follows the latest
            ' field values.
            Dim isValid As Boolean = True
            If Not Me.Main_IsValid() Then isValid = False

            'Apply control permissions based on 'cached' IsDirty states (i.e., states tied to an Enum are to be 'cached')
            If isDirty <> isDirtyLast Then
                isDirtyLast = isDirty
            End If

            'Dirty and valid, therefore can Save
            If isDirty AndAlso isValid Then
                ' Save is Enabled only when there are unsaved changes and all required fields are
                ' set. For example, dirty but with no part chosen leaves Save Disabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Cancel/Close Button
            If Not isDirty Then
                ' A clean screen keeps the button's default caption; once dirty it reads Cancel,
                ' with the ampersand giving the Alt+C access key.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel" 'Dirty, therefore Cancel
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            'Delete Button
            If .SalesOrderLineID IsNot Nothing Then
                ' Delete is offered only for a line that already has a SalesOrderLineID, since a
                ' new line has nothing stored to delete.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With


    End Sub

    ''' <summary>
    ''' Required fields for saving are the sales order, supplier, machine and part; quantity and
    ''' prices are not checked here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .SalesOrderID.HasValue Then Return False
            If Not .SupplierID.HasValue Then Return False
            If Not .MachineIDComboBox.SelectedValue.HasValue Then Return False
            If Not .PartID.HasValue Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Builds a State snapshot from whether the line is new or existing, whether a machine is
    ''' chosen, and the order's has-line and confirmed flags. Nullable flags count only when they
    ''' exactly match True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(
                Not .SalesOrderLineID.HasValue,
                .SalesOrderLineID.HasValue,
                Not .MachineIDComboBox.SelectedValue.HasValue,
                GeneralHelpers.ExactMatch(.HasSalesOrderLine, True),
                GeneralHelpers.ExactMatch(.IsConfirmedOrder, True)
        )
        End With
    End Function

    ''' <summary>
    ''' Recomputes State, clears every tracked control's state permission, sets the restrictions
    ''' that apply, and then applies them. Resetting first is what lets a restriction lift when its
    ''' condition stops holding.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .CustomerUnitPriceTextBox.ControlPermissions.ResetState()
                .DeliveryOptionIDComboBox.ControlPermissions.ResetState()
                .QuantityTextBox.ControlPermissions.ResetState()
                .SupplierIDSelector.ControlPermissions.ResetState()
                .SupplierIDSelector_Button.ControlPermissions.ResetState()
                .SupplierUnitPriceTextBox.ControlPermissions.ResetState()
                .MachineIDComboBox.ControlPermissions.ResetState()
                .PartIDSelector.ControlPermissions.ResetState()
                .PartIDSelector_Button.ControlPermissions.ResetState()
                .Main_EditPartButton.ControlPermissions.ResetState()

                ' A confirmed order makes prices, delivery option, quantity, supplier, machine and
                ' part read-only. Save and Delete become read-only too, and Edit Part is disabled.
                If _currentState.IsConfirmedOrder Then
                    .CustomerUnitPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .DeliveryOptionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                ' The machine is also locked for an existing line or when the order already has a
                ' line. Since every condition writes the same value, the order of these checks
                ' does not matter.
                If _currentState.Edit Then
                    .MachineIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasSalesOrderLine Then
                    .MachineIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .MachineIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .PartIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .PartIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .QuantityTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .SupplierIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .SupplierIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .SupplierUnitPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsConfirmedOrder Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                ' With no machine chosen, Edit Part is disabled, because applying a picked part
                ' needs a machine model.
                If _currentState.HasNoMachineID Then
                    .Main_EditPartButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.IsConfirmedOrder Then
                    .Main_EditPartButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                'Apply permissions
                .CustomerUnitPriceTextBox.ControlPermissions.ApplyPermissionType()
                ' Every control reset above is applied here, so a new restriction needs both a
                ' ResetState and an ApplyPermissionType call.
                .DeliveryOptionIDComboBox.ControlPermissions.ApplyPermissionType()
                .QuantityTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
                .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .SupplierUnitPriceTextBox.ControlPermissions.ApplyPermissionType()
                .MachineIDComboBox.ControlPermissions.ApplyPermissionType()
                .PartIDSelector.ControlPermissions.ApplyPermissionType()
                .PartIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .Main_EditPartButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "UI Event Handlers - Save"

    ''' <summary>
    ''' Saves the line through the DataBinder, then closes, reloads in edit mode, or resets
    ''' according to the configuration, and recalculates the order totals after any successful save.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isSaved As Boolean = True
        Dim saveAndClose As Boolean = True
        Dim isReloadDropDownCaches As Boolean = False

        With _cfg.Fields
            ' Repeats the permission check, because the Alt+S shortcut and direct calls reach this
            ' method as well as the button.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
            ' PreSave can veto the save; in that case nothing is written and the dialog stays as
            ' it is.
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            isSaved = _cfg.DataBinder.Main_Save()
            If isSaved Then
                isReloadDropDownCaches = True
            End If

            If isSaved And saveAndClose Then
                ' Close-on-save ends the dialog with OK; otherwise, unless reset-on-save is set,
                ' the screen reloads for the saved line using the SalesOrderLineID that the save
                ' filled in.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
                    _cfg.Refresh()
                End If
            End If
            If isReloadDropDownCaches Then
                ' Totals recalculation runs after any successful save, whatever the close or
                ' reload choice, and before the reset-on-save Refresh below.
                _cfg.BusinessLogic.Main_PostSave()
            End If

            If isSaved And saveAndClose Then
                ' Reset-on-save reinitialises the screen without setting a line ID in
                ' SpawnParameters, unlike the reload branch above.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Closes with Cancel straight away; no unsaved-changes prompt is shown here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Deletes only after the user confirms. The dialog closes with OK only if the DataBinder
    ''' reports success; otherwise it stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                Dim isDeleted As Boolean = False
                isDeleted = _cfg.DataBinder.Delete()
                If isDeleted Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Recalculates the parent sales order's totals through SalesOrder_CalcTotals, and returns
    ''' False when there is no sales order or the call fails.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields

            ' Without a sales order there is nothing to total, so the user is told and no
            ' procedure is run.
            If Not .SalesOrderID.HasValue Then
                MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL")
                Return False
            End If

            Dim success As Boolean = True
            Dim procResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
            If Not procResult.Success Then
                success = False
                ' Validation failures are only shown to the user; other failures are also logged
                ' through MainForm before the message appears.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
            End If
            Return success

        End With
    End Function
End Class

End Namespace
