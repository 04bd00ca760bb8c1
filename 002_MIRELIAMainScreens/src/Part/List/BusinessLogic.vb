Imports CloudStreet.WinForms.Layout.Screens

Namespace Part.List

    ''' <summary>
    ''' Event handlers for the parts list screen. Every handler reads and changes screen state only
    ''' through the configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

#Region "Business Logic Methods"

        ''' <summary>
        ''' The configuration is kept for the life of this object, and every handler below works
        ''' through it.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Action Handlers"

        ''' <summary>
        ''' ADDPARTBUTTON_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub ADDPARTBUTTON_Click(sender As Object, e As EventArgs)

#Region "Locals"
            With _cfg.Fields
#End Region

#Region "Execute Before Locic"
                Try
                    ' The pre-navigation hook can veto opening the editor. When it reports failure
                    ' the editor is not opened, and its message is shown only if it supplied one.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ADDPARTBUTTON_PreNav(sender, e)

                    If Not _cfg.CustomMethodResult.Success Then

                        If _cfg.CustomMethodResult.HasMessage Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If

                        Exit Sub

                    End If

                Catch ex As Exception
                    ' If the hook throws, the exception is logged and the editor is not opened, so
                    ' the click does nothing.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "ADDPARTBUTTON_Click")
                    Exit Sub
                End Try
#End Region

                'Open Editor Screen and Navigate.
                Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Part.Editor.Configuration), New MIRELIA.Main.Screens.Part.Editor.SpawnParameters() With {.OrderTypeID = _cfg.Fields.OrderTypeIDFilterComboBox.SelectedValue})

                ' The list is reloaded after a save. It is also reloaded after a cancel if the
                ' result reports row version validation, so both conditions are needed.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If

                ' A cancelled dialog sends focus back to the first filter. After a cancel with row
                ' version validation, the list is refreshed first and then focus moves.
                If result.Result = DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If
            End With

        End Sub

        ''' <summary>
        ''' KeyDown
        ''' </summary>
        ''' <param name="e">The System.Windows.Forms.KeyEventArgs containing the event data.</param>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

#Region "Locals"
                With _cfg
#End Region

                    ' Returning here leaves F11 unhandled by this screen.
                    If e.KeyCode = Keys.F11 Then
                        ' Let F11 Perculate
                        Exit Sub
                    End If

                    ' Alt+C is left alone here so that a handler further up the chain can take it.
                    If (e.Alt And e.KeyCode = Keys.C) Then
                        ' Hot key collisions for ALT-key combinations push that key combination up the chain.
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A width of zero means the expanded filter panel is collapsed, so F4
                        ' highlights whichever button would change the panel's current state.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' If the screen does not have a filter panel the FilterButton is required.
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            ' The button is selected before its handler runs, so focus looks the
                            ' same as after a real click. Passing Nothing is fine because the
                            ' filter handler never reads sender or e.
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        'If the screen does not have a filter panel the ClearFilterButton is required.
                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            ' As with Alt+F, this only runs while the button is enabled, and the
                            ' clear handler does not use its arguments.
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub
                    End If

                End With       'locals

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' This catch has to stay before the general one, because VB uses the first Catch
                ' whose type matches.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' This check runs whether or not an exception was thrown, so an abort set anywhere
                ' in the handler is reported.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "KeyDown")
            End Try

        End Sub

        ''' <summary>
        ''' RefreshGrids_GridTab
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' The grid is initialised on first use, before any decision is made about reloading
            ' it.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' A reload is skipped only when the screen is initialised, the grid is not dirty, and
            ' the cached data is valid. If any of these fails, the data is fetched again.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()

            ' The grid's dependency permission is enabled only after its data has been refreshed.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub

        ''' <summary>
        ''' Grid_ButtonClick
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="buttonName">The name of Button Clicked.</param>
        ''' <param name="row">The grid row clicked.</param>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITPARTBUTTON"

                        ' A row without a PartID has nothing to edit, so the click is ignored.
                        If row.Value(Fields.Grid_Columns.PartID) Is Nothing Then Exit Sub
                        'linked grid

                        'link to screen part.Fields and setting the primary key field
                        Dim Result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Part.Editor.Configuration), New MIRELIA.Main.Screens.Part.Editor.SpawnParameters() With {.PartID = row.Value(Fields.Grid_Columns.PartID)})

                        ' Same refresh rule as adding a part. Unlike adding, a cancel here does
                        ' not move focus to the filters.
                        If Result.Result <> DialogResult.Cancel OrElse Result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Grid_RowDoubleClick
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="row">The grid row clicked.</param>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                ' A double-click edits only when the edit button is enabled, or when it has
                ' ReadOnly permission and is neither a data action nor modal. Any other permission
                ' makes the double-click do nothing.
                If Fields.Grid_Columns.EditPartButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse
                  (Fields.Grid_Columns.EditPartButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso
                   Fields.Grid_Columns.EditPartButton.IsDataAction = False AndAlso
                   Fields.Grid_Columns.EditPartButton.ControlPermissions.IsModal = False) Then
                    ' Routing through the button handler means double-click and button click
                    ' follow the same rules.
                    Grid_ButtonClick(sender, "GRID_EDITPARTBUTTON", row)
                End If

            End With

        End Sub

        ''' <summary>
        ''' FilterButton_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

#Region "Execute Pre Logic"
                ' Cached grid data is dropped before the refresh so that the results follow the
                ' current filter values.
                Grid_DATA.CacheItem = Nothing
                ' The flag is set before Refresh runs. Each filter change and Clear set it back to
                ' False.
                _cfg.IsFilterButtonClicked = True
#End Region

#Region "Execute Refresh"
                _cfg.Refresh()
#End Region

            End With

        End Sub

        ''' <summary>
        ''' ClearFilterButton_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

#Region "Execute Pre Logic"
                Grid_DATA.CacheItem = Nothing

                'Initialize the filters within the Spawn Parameters
                _cfg.SpawnParameters = New Screens.Part.List.SpawnParameters()

                'Currently you have to clear any Non-Textual filters, UI Controls for the ID and Value are needed, these ares normally Enumerations.
                'Combo and Selector Fields (Value Field within the Field Control and the ID - Selected Value must be cleared)
                .OrderTypeIDFilterComboBox.SelectedValue = Nothing
                ' The selector keeps the client ID apart from its display text, so both must be
                ' cleared, matching how they are both set after picking a client.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .MachineRangeIDFilterComboBox.SelectedValue = Nothing

                'Textboxes and Fields (Only Value Field within the Field Control Needs to be cleared)
                .DBSearchTextFilterTextBox.Value = Nothing

                'Checkboxes and Fields (Withing the field)
                .IsActiveFilterCheckBox.IsChecked = True

                ' Reset before Refresh so the reload does not count as a Filter click.
                _cfg.IsFilterButtonClicked = False
#End Region

#Region "Execute Refresh"
                _cfg.Refresh()
#End Region

            End With

        End Sub

        ''' <summary>
        ''' CollapseFilterButton_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' This expects the content panel to be a TableLayoutPanel with at least one child
            ' control. Focus moves to the control after its first child.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' ExpandFilterButton_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus goes to the first filter so the user can type straight away.
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' ClientIDFilterSelector_Button_Click
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' The selector opens with no client preselected.
                Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters() With {.ClientID = Nothing})

                ' A cancelled selection leaves the current client ID and text unchanged.
                If result.Result <> DialogResult.Cancel Then
                    .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
                End If

            End With

        End Sub

        ''' <summary>
        ''' OrderTypeIDFilterComboBox_SelectedValueChanged
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub OrderTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The Filter button stays locked while the filter values are invalid. It is
                    ' checked on every change, so it unlocks as soon as the values become valid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

#Region "Execute Pre Logic"
                    ' Any change to a filter makes the cached grid data stale.
                    Grid_DATA.CacheItem = Nothing
#End Region

#Region "Execute Refresh and Post Logic"
                    ' Only when initialised, so values set while the screen loads do not hide the
                    ' content. Later changes hide the grid until Filter is pressed.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
#End Region

                End With

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' Screen data errors pass their own type and messages. Any other exception goes
                ' through the general handler with a fixed error type.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "OrderTypeIDFilterComboBox_SelectedValueChanged")
            End Try

        End Sub

        ''' <summary>
        ''' ClientIDFilterSelector_TextChanged
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Same rule as the order type filter: the Filter button is only enabled while
                    ' every filter value is valid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

#Region "Execute Pre Logic"
                    Grid_DATA.CacheItem = Nothing
#End Region

#Region "Execute Refresh and Post Logic"
                    ' Skipped during loading. After that, editing the client text hides the
                    ' results until Filter is pressed.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
#End Region

                End With

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "ClientIDFilterSelector_TextChanged")
            End Try

        End Sub

        ''' <summary>
        ''' MachineRangeIDFilterComboBox_SelectedValueChanged
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub MachineRangeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Same validity check as the other filters, run again on each change.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

#Region "Execute Pre Logic"
                    Grid_DATA.CacheItem = Nothing
#End Region

#Region "Execute Refresh and Post Logic"
                    ' Skipped during loading. After that, a new machine range hides the results
                    ' until Filter is pressed.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
#End Region

                End With

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "MachineRangeIDFilterComboBox_SelectedValueChanged")
            End Try

        End Sub

        ''' <summary>
        ''' DBSearchTextFilterTextBox_TextChanged
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' This runs on every text change, so the button's lock state follows each
                    ' keystroke.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

#Region "Execute Pre Logic"
                    Grid_DATA.CacheItem = Nothing
#End Region

#Region "Execute Refresh and Post Logic"
                    ' Skipped during loading. After that, typing hides the results until Filter is
                    ' pressed.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
#End Region

                End With

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
            End Try

        End Sub

        ''' <summary>
        ''' IsActiveFilterCheckBox_ToggleStateChanged
        ''' </summary>
        ''' <param name="sender">The object that fired this event.</param>
        ''' <param name="e">The System.EventArgs containing the event data.</param>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The Clear handler sets this checkbox, which can also run this check.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

#Region "Execute Pre Logic"
                    Grid_DATA.CacheItem = Nothing
#End Region

#Region "Execute Refresh and Post Logic"
                    ' Skipped during loading. After that, toggling hides the results until Filter
                    ' is pressed.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
#End Region

                End With

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Part\Part.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            End Try

        End Sub

#End Region

    End Class

End Namespace
