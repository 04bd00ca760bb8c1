Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

Namespace DBUser.List

    ''' <summary>
    ''' Builds every control and grid column for the users list: the filters of DBUser_List, the
    ''' grid of users with Reset Password and Edit, and the Add User and Export Report buttons.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor's last step can pass it to Tabs.UseCustomKeyHandlers;
        ''' nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Builds every control once, in dependency order. The Grid_Columns properties are assigned
        ''' before the Grid is created from GetType(Grid_Columns), so they already hold values then.
        ''' GridTab is created before the TabStrip that lists it, and the TabStrip is created before
        ''' its key handlers are attached.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' Nullable Integer, so the screen starts with no screen ID rather than zero.
            AppScreenID = Nothing
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Users"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is read from WFSV.CurrentUser once, here. A later change to the current
            ' user shows only when a new Fields is built.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            '- Filter panel
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Same caption as the expanded label, but vertical, because View puts it in the 40 px
            ' collapsed strip under the expand button.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' Both toggle buttons are 29 px high, leaving 6 px of the 35 px header row in View for
            ' their bottom padding.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the mnemonic letter: F in Filter, L in Clear.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption, in bold 8 pt pale yellow. View gives it the 40 px row
            ' at the bottom of the filter panel.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Only these filter-panel labels get a DesignPermissionType here. The header labels
            ' and the four panel buttons keep whatever the control defaults to.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Tabs
            GridTab = New Tab With {.Name = TAB_GRID, .Caption = "Users"}
            ' "Admin" is the security group used throughout this class: on this tab, both action
            ' buttons, every grid column and the Grid itself.
            GridTab.ControlPermissions.SecurityGroup = "Admin"

            '- Grid actions
            AddDBUserButton = New Button With {.Caption = "&Add User", .Name = Constants.ADDDBUSERBUTTON, .Height = 29, .IsDataAction = True}
            AddDBUserButton.ControlPermissions.SecurityGroup = "Admin"
            ExportReportButton = New Button With {.Caption = "&Export Report", .Name = Constants.EXPORTREPORTBUTTON, .Height = 29}
            ExportReportButton.ControlPermissions.SecurityGroup = "Admin"

            '- Filters
            DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Second filter; its caption label is built the same way as the search label's.
            UserRoleIDFilterComboBox = New ComboBox With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
            UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            UserRoleIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "User Role:"}
            UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Third filter, with the same IsFilter, Name and 23 px Height pattern.
            IsCompositeActiveFilterCheckBox = New CheckBox With {.Name = "IsCompositeActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsCompositeActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsCompositeActiveFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsCompositeActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Grid
            Grid_Columns.DBUserID = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser.Fields.DBUSERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            ' Pinned left, so User Name stays in view when the grid scrolls sideways. Column
            ' widths total 90 + 130 + 50 + 90 + 160 + 90 + 120 = 730 px for data, plus 110 + 29 =
            ' 139 px for the two button columns: 869 px in all.
            Grid_Columns.UserName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.USERNAME, ColumnType.Text, "User Name", 90, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                   False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.DisplayName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME, ColumnType.Text, "Display Name", 130, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.UserInitials = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.USERINITIALS, ColumnType.Text, "Initials", 50, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.UserRoleName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.USERROLENAME, ColumnType.Text, "User Role", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.EmailAddress = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", 160, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.OfficePhone = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.OFFICEPHONE, ColumnType.Text, "Office Phone", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.UserStatusName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUser_List.Fields.USERSTATUSNAME, ColumnType.Text, "Status", 120, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                         False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            ' The two action columns differ from the data columns in three ways. They use
            ' ColumnType.Button and PermissionType.Enabled instead of ReadOnly, and their first
            ' Boolean argument is True. Both are pinned right.
            Grid_Columns.ResetPasswordButton = New GridColumn(GRID_RESETPASSWORDBUTTON, ColumnType.Button, "Reset Password", 110, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                              True, False, False, False, Nothing, Nothing, Nothing, "Admin")
            ' A 29 px wide column captioned ">>", matching the 29 px height of the panel's other
            ' buttons.
            Grid_Columns.EditDBUserButton = New GridColumn(GRID_EDITDBUSERBUTTON, ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                           True, False, False, False, Nothing, Nothing, Nothing, "Admin")

            ' Given the Grid_Columns type rather than a list, together with the key field, Enabled
            ' permission and the "Admin" group.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Constants.GRID, GetType(Grid_Columns), MIRELIA.Common.DAL.Silos.DBUser.Fields.DBUSERID, PermissionType.Enabled,
                                                                False, False, False, False, False, False, "Admin")

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
            ' Must run after Tabs exists. It is the constructor's last step.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle labels, this one is not tied to an IFields member.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        '- Filters Bar
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Set to Nothing by the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        '- Grid actions
        Public Property AddDBUserButton As Button
        Public Property ExportReportButton As Button

        '- Filters
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        Public Property UserRoleIDFilterComboBox As ComboBox
        Public Property UserRoleIDFilterComboBox_Label As Label
        Public Property IsCompositeActiveFilterCheckBox As CheckBox
        Public Property IsCompositeActiveFilterCheckBox_Label As Label

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Every property is Shared. The columns therefore belong to the type, not to one Fields
        ''' instance, and building a second Fields replaces them for all instances.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property DBUserID As GridColumn
            Public Shared Property UserName As GridColumn
            Public Shared Property DisplayName As GridColumn
            Public Shared Property UserInitials As GridColumn
            Public Shared Property UserRoleName As GridColumn
            Public Shared Property EmailAddress As GridColumn
            Public Shared Property OfficePhone As GridColumn
            Public Shared Property UserStatusName As GridColumn
            Public Shared Property ResetPasswordButton As GridColumn
            Public Shared Property EditDBUserButton As GridColumn
        End Structure
    End Class

End Namespace
