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

Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' Builds every control and grid column for the role permissions list: the role filter and the
    ''' grid of each role's permission type per security group, with Edit.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' All controls are built here, up front. View.CreateScreen later places these same
        ''' instances, so Fields must exist before the screen is laid out.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            AppScreenID = Nothing
            ' _cfg is set before anything else because Tabs.UseCustomKeyHandlers, at the end of
            ' this constructor, is given _cfg.
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Role Permissions"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' AutoSize is off and the text is aligned TopRight, so the label fills the fixed 300
            ' px header cell that View gives it. The caption reads display name, " - ", then role.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            '- Filter panel
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The & marks the access-key letter of each caption: F for Filter, l for Clear.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' These labels and the role filter carry no SecurityGroup. The tab, grid and every
            ' visible column instead name "Admin".
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Tabs
            GridTab = New Tab With {.Name = TAB_GRID, .Caption = "Role Permissions"}
            ' The same "Admin" group is given to this tab, the grid and the four visible columns,
            ' so one group governs the whole screen.
            GridTab.ControlPermissions.SecurityGroup = "Admin"

            '- Filters
            UserRoleIDFilterComboBox = New ComboBox With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
            UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            UserRoleIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "User Role:"}
            UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled


            '- Grid
            Grid_Columns.UserRoleSecurityID = New GridColumn(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.Fields.USERROLESECURITYID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
            ' The role name is pinned left at 160 px, so it stays visible while the grid scrolls
            ' sideways. The name, group and permission columns are all ReadOnly.
            Grid_Columns.UserRoleName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.Fields.USERROLENAME, ColumnType.Text, "User Role", 160, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.SecurityGroupName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME, ColumnType.Text, "Security Group", 220, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                            False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            Grid_Columns.PermissionTypeName = New GridColumn(MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.Fields.PERMISSIONTYPENAME, ColumnType.Text, "Permission Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                             False, False, False, False, Nothing, Nothing, Nothing, "Admin")
            ' The Edit column is the only Enabled column. It is pinned right at 29 px with a ">>"
            ' caption, and its clicks reach BusinessLogic.Grid_ButtonClick through Controller.
            Grid_Columns.EditDBUserRoleSecurityButton = New GridColumn(GRID_EDITDBUSERROLESECURITYBUTTON, ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                                       True, False, False, False, Nothing, Nothing, Nothing, "Admin")

            ' The grid reads its columns from the Grid_Columns type, so every Grid_Columns
            ' property must be assigned above before this line runs.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Constants.GRID, GetType(Grid_Columns), MIRELIA.Common.DAL.Silos.DBUserRoleSecurity_List.Fields.USERROLESECURITYID, PermissionType.Enabled,
                                                                False, False, False, False, False, False, "Admin")

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The user info label is not part of IFields, unlike the title and subtitle labels.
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
        ''' AppScreenID is nullable and set to Nothing in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        '- Filters
        Public Property UserRoleIDFilterComboBox As ComboBox
        Public Property UserRoleIDFilterComboBox_Label As Label

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' The column properties are Shared, so each new Fields instance overwrites the columns of
        ''' any earlier one.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property UserRoleSecurityID As GridColumn
            Public Shared Property UserRoleName As GridColumn
            Public Shared Property SecurityGroupName As GridColumn
            Public Shared Property PermissionTypeName As GridColumn
            Public Shared Property EditDBUserRoleSecurityButton As GridColumn
        End Structure
    End Class

End Namespace
