Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Security

Namespace EventLog.List

    ''' <summary>
    ''' Builds every control and grid column for the event log of the scheduled jobs: the filters (status and the dates started), the grid and its buttons for the row's job.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set first in the constructor so that the tab strip, built last, can be tied to it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The tab, the grid, its columns and buttons all fall in this security group.
        ''' </summary>
        Private Const _securityGroup As String = "System"

        ''' <summary>
        ''' Builds the controls in a fixed order: labels and buttons, the tab, the filters, the
        ''' column definitions, the grid that reads those columns, and last the tab strip. No data
        ''' is loaded here; DataBinder.RefreshMainFilters fills the combo later.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' A fixed screen id, set on each construction.
            AppScreenID = 1044
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Event Log"
            }

            ' Gets no caption here and stays empty unless other code sets one.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is fixed at construction from WFSV.CurrentUser, so it shows the user
            ' current when the screen was built. AutoSize is off and the text is aligned top right
            ' for the fixed 300 px cell the View gives this label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Shown in the expanded filter column. Its twin below uses vertical text to fit the 40
            ' px collapsed column.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' It is 29 px tall because the View puts it in a 35 px row with 6 px bottom padding:
            ' 35 - 6 = 29. The expand button follows the same rule.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' DataBinder.RefreshMainFilters enables or disables it according to Filters_IsValid.
            ' The Clear button has no such toggle here.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            ' Sits to the left of the Filter button; both are 80 px wide in the bottom row of the
            ' View's expanded filter panel.
            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Empty until a filter check writes its message here.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' These plain labels get Design permission Enabled but no security group, unlike the
            ' tab, the grid and its columns.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Tabs
            GridTab = New Tab With {
                .Name = TAB_GRID,
                .Caption = "Event Log"
            }
            GridTab.ControlPermissions.SecurityGroup = _securityGroup

            '- Filters
            EventStatusIDFilterComboBox = New ComboBox With {
                .Name = "EventStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            EventStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' The caption the View's AddFilterRows places in the 20 px row above the combo.
            EventStatusIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Status:"
            }
            EventStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Set to seven days before today on first load. When both dates hold values,
            ' Filters_IsValid rejects a From date after the To date. It compares the date parts
            ' only, so the time of day is ignored.
            FromDateFilterDatePicker = New DatePicker With {
                .Name = "FromDateFilterDatePicker",
                .IsFilter = True,
                .Height = 23
            }
            FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            FromDateFilterDatePicker_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "From Date:"
            }
            FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Empty on first load, and an empty value skips the date check in Filters_IsValid. The
            ' value is passed to the data layer as it stands.
            ToDateFilterDatePicker = New DatePicker With {
                .Name = "ToDateFilterDatePicker",
                .IsFilter = True,
                .Height = 23
            }
            ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ToDateFilterDatePicker_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "To Date:"
            }
            ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Grid columns
            Grid_Columns.EventLogID = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Also hidden, so each row carries its job id without showing it.
            Grid_Columns.JobID = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A date column declared as Text, with the pattern "dd/MM/yyyy HH:mm" as its last
            ' argument. The Ended and Blocked Until columns pass the same pattern; every other
            ' column passes Nothing there. The number in the eleventh position (25 here) differs
            ' between the visible columns.
            Grid_Columns.StartDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.STARTDATETIME, ColumnType.Text, "Started", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 25, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, "dd/MM/yyyy HH:mm")
            Grid_Columns.EndDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.ENDDATETIME, ColumnType.Text, "Ended", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 25, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, "dd/MM/yyyy HH:mm")
            Grid_Columns.JobName = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.JOBNAME, ColumnType.Text, "Job", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 50, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EventTypeName = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.EVENTTYPENAME, ColumnType.Text, "Event Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 20, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EventStatusName = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.EVENTSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 30, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ScheduleName = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULENAME, ColumnType.Text, "Schedule", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 30, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BlockedUntilDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.BLOCKEDUNTILDATETIME, ColumnType.Text, "Blocked Until", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 25, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, "dd/MM/yyyy HH:mm")
            Grid_Columns.ShortJobErrorMessage = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.SHORTJOBERRORMESSAGE, ColumnType.Text, "Error", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 60, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortNotes = New GridColumn(MIRELIA.Common.DAL.Silos.EventLog_List.Fields.SHORTNOTES, ColumnType.Text, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 40, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '-- buttons
            Grid_Columns.ClearBlockedUntilDateTimeButton = New GridColumn("GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON", ColumnType.Button, "Clear Blocked", 95, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                   True, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like the Clear Blocked column above, this is a button column and differs from the
            ' data columns in four ways. Its first argument is a literal name, not a data-layer
            ' field. Its fourth argument is a number (95, 60, 29) where data columns pass Nothing.
            ' It is pinned right. Its seventh argument is True.
            Grid_Columns.ResetButton = New GridColumn("GRID_DBSCHEDULEJOB_RESETBUTTON", ColumnType.Button, "Reset", 60, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                   True, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Sets the seventh argument False, unlike the other two button columns. The Controller
            ' binds only BusinessLogic.Grid_ButtonClick to the grid's ButtonClick event.
            Grid_Columns.EditEventLogButton = New GridColumn("GRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                   False, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' After all the Grid_Columns assignments: the grid reaches its columns through them.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Constants.GRID,
                             GetType(Grid_Columns),
                             MIRELIA.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID,
                             PermissionType.Enabled,
                             False, False, False,
                             False, False, False,
                             _securityGroup, False, Nothing,
                             Nothing, Nothing,
                             False, False)

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
            ' _cfg was assigned at the top of the constructor, so it is already set when the tab
            ' strip receives it here.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Part of IFields, as the title label is. The user-info label below is not, so the View
        ''' reaches it through this class.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label

        '- Filters Bar
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        ''' <summary>
        ''' Configuration.SetContentPanelVisibility enables or disables it to match whether the
        ''' content panel is visible.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Filters_IsValid clears this caption on every call and writes its message when the dates
        ''' conflict.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, but the constructor always sets it.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Built from GridTab alone together with TAB_GRID. Configuration.Refresh compares
        ''' SelectedTab against that same name.
        ''' </summary>
        Public Property Tabs As TabStrip

        '- Tabs
        Public Property GridTab As Tab

        '- Filters
        Public Property EventStatusIDFilterComboBox As ComboBox
        Public Property EventStatusIDFilterComboBox_Label As Label
        Public Property FromDateFilterDatePicker As DatePicker
        Public Property FromDateFilterDatePicker_Label As Label
        Public Property ToDateFilterDatePicker As DatePicker
        Public Property ToDateFilterDatePicker_Label As Label

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Shared, as on the other lists: the grid is given this type and reads the columns from it.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These properties are shared, so every Fields instance writes the same column
            ''' objects. Each new constructor replaces the definitions an earlier instance set.
            ''' </summary>
            Public Shared Property EventLogID As GridColumn
            Public Shared Property JobID As GridColumn
            Public Shared Property StartDateTime As GridColumn
            Public Shared Property EndDateTime As GridColumn
            Public Shared Property JobName As GridColumn
            Public Shared Property EventTypeName As GridColumn
            Public Shared Property EventStatusName As GridColumn
            Public Shared Property ScheduleName As GridColumn
            Public Shared Property BlockedUntilDateTime As GridColumn
            Public Shared Property ShortJobErrorMessage As GridColumn
            Public Shared Property ShortNotes As GridColumn
            Public Shared Property ClearBlockedUntilDateTimeButton As GridColumn
            Public Shared Property ResetButton As GridColumn
            Public Shared Property EditEventLogButton As GridColumn
        End Structure
    End Class

End Namespace
