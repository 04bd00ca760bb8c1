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

Namespace ErrorLog.List

    ''' <summary>
    ''' Builds every control and grid column for the error log list: the filters (error type and the dates logged) and the grid.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The configuration is kept so the tab strip can be given it for key handling at the end
        ''' of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The tab, the grid, its columns and buttons all fall in this security group.
        ''' </summary>
        Private Const _securityGroup As String = "System"

        ''' <summary>
        ''' Order matters in this constructor. Every Grid_Columns property is assigned before the
        ''' Grid is built from GetType(Grid_Columns), and GridTab exists before the TabStrip is
        ''' built from it.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            AppScreenID = 1042
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Error Log"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is read from the current user once, at construction time.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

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

            ' SetContentPanelVisibility in Configuration enables this button only while the
            ' content panel is visible.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' RefreshMainFilters enables or disables this button according to Filters_IsValid.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }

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

            ' These labels carry an Enabled design permission but no security group. Only the tab,
            ' the grid and its visible columns are given _securityGroup.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Tabs
            GridTab = New Tab With {
                .Name = TAB_GRID,
                .Caption = "Error Log"
            }
            ' The same group is used for the grid and its columns, so one group's permissions
            ' govern the whole tab.
            GridTab.ControlPermissions.SecurityGroup = _securityGroup

            '- Filters
            ErrorTypeIDFilterComboBox = New ComboBox With {
                .Name = "ErrorTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' ApplyInitialPermissions applies the permission type of this combo box and of both
            ' date pickers.
            ErrorTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ErrorTypeIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Error Type:"
            }
            ErrorTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' On first load, RefreshMainFilters sets this to today and leaves the To date empty,
            ' so the initial filter has no upper bound.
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
            Grid_Columns.ErrorLogID = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is a Text column whose last argument gives the display format "dd/MM/yyyy
            ' HH:mm", day first. The numbers 25, 30, 50, 60, 80 and 25 passed to the visible
            ' columns are their width values. The ErrorLogID column above is Hidden and has no
            ' caption.
            Grid_Columns.ErrorDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.ERRORDATETIME, ColumnType.Text, "Date/Time", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 25, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, "dd/MM/yyyy HH:mm")
            Grid_Columns.ErrorTypeName = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.ERRORTYPENAME, ColumnType.Text, "Error Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 30, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EventName = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME, ColumnType.Text, "Event", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 50, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.UserErrorMessage = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.USERERRORMESSAGE, ColumnType.Text, "User Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 60, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ErrorMessage = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.ERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 80, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' LoginName is the last data column. After it comes only the button column, pinned to
            ' the right.
            Grid_Columns.LoginName = New GridColumn(MIRELIA.Common.DAL.Silos.ErrorLog.Fields.LOGINNAME, ColumnType.Text, "Login", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 25, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '-- buttons
            Grid_Columns.EditErrorLogButton = New GridColumn("GRID_EDITERRORLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                   False, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' After all the Grid_Columns assignments: the grid reaches its columns through them.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Constants.GRID,
                             GetType(Grid_Columns),
                             MIRELIA.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID,
                             PermissionType.Enabled,
                             False, False, False,
                             False, False, False,
                             _securityGroup, False, Nothing,
                             Nothing, Nothing,
                             False, False)

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
            ' The tab strip receives the configuration, whose SelectNext and SelectPrevious
            ' overrides step through these tabs when Fields and Tabs exist.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' The subtitle label is given a font and colour but no caption here.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle, this label does not implement an IFields member. View
        ''' places it at a fixed 300 px width beside the title.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        '- Filters Bar
        Public Property FilterPanelClearButton As Button
        ''' <summary>
        ''' Enter in the error type combo box is wired to this button's handler as well.
        ''' </summary>
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Filters_IsValid clears this caption on every call and writes a message only when the
        ''' From date is after the To date.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Set in the constructor. It is nullable and has no other writer in these files.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip

        '- Tabs
        Public Property GridTab As Tab

        '- Filters
        Public Property ErrorTypeIDFilterComboBox As ComboBox
        ''' <summary>
        ''' Each filter's label is placed by View.AddFilterRows in the 20 px caption row above its
        ''' control.
        ''' </summary>
        Public Property ErrorTypeIDFilterComboBox_Label As Label
        Public Property FromDateFilterDatePicker As DatePicker
        Public Property FromDateFilterDatePicker_Label As Label
        Public Property ToDateFilterDatePicker As DatePicker
        ''' <summary>
        ''' RefreshMainFilters sets this to Nothing on first load.
        ''' </summary>
        Public Property ToDateFilterDatePicker_Label As Label

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Shared, as on the other lists: the grid is given this type and reads the columns from it.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These are Shared, so building a second Fields replaces the column objects for every
            ''' instance. Any grid built earlier keeps whatever it took from them.
            ''' </summary>
            Public Shared Property ErrorLogID As GridColumn
            Public Shared Property ErrorDateTime As GridColumn
            Public Shared Property ErrorTypeName As GridColumn
            Public Shared Property EventName As GridColumn
            Public Shared Property UserErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            Public Shared Property LoginName As GridColumn
            ''' <summary>
            ''' Clicks on this pinned column raise Grid.ButtonClick, which the Controller routes to
            ''' BusinessLogic.Grid_ButtonClick.
            ''' </summary>
            Public Shared Property EditErrorLogButton As GridColumn
        End Structure
    End Class

End Namespace
