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

Namespace RemoteServer.List

    ''' <summary>
    ''' Builds every control and grid column for the remote server list, which has no filters.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only to hand to the tab strip's custom key handlers at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The tab, the grid, its columns and buttons all fall in this security group.
        ''' </summary>
        Private Const _securityGroup As String = "System"

        ''' <summary>
        ''' Builds the header labels, the tab, the Add button, the grid columns, the grid and the
        ''' tab strip, in that order; the grid and the strip need the parts made before them.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            AppScreenID = 1041
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Remote Servers"
            }

            ' Given no caption here, only its font and yellow colour.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption joins the current user's display name and role with a dash and is set
            ' once, when the Fields are built. AutoSize is off so the label fills the fixed
            ' 300-wide cell that View gives it, with the text right-aligned.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            '- Tabs
            GridTab = New Tab With {
                .Name = TAB_GRID,
                .Caption = "Remote Servers"
            }
            GridTab.ControlPermissions.SecurityGroup = _securityGroup

            '- Grid Actions
            AddRemoteServerButton = New Button With {
                .Caption = "&Add Remote Server",
                .Name = "ADDREMOTESERVERBUTTON",
                .Height = 29,
                .IsDataAction = True
            }
            AddRemoteServerButton.ControlPermissions.SecurityGroup = _securityGroup

            '- Filters
            '- Grid columns
            Grid_Columns.RemoteServerID = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible text columns pass Nothing as the fourth argument and a number as the
            ' eleventh (60 here, 30 for the server type, 50 for the display name); all of them are
            ' read-only and in the screen's security group.
            Grid_Columns.AdminName = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.ADMINNAME, ColumnType.Text, "Admin Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 60, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RemoteServerTypeName = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERTYPENAME, ColumnType.Text, "Server Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 30, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServerName = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.SERVERNAME, ColumnType.Text, "Server Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 60, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Port and IsSecure reverse that pattern, with 60 in the fourth argument and Nothing
            ' in the eleventh.
            Grid_Columns.Port = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.PORT, ColumnType.Integer, "Port", 60, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.UserName = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.USERNAME, ColumnType.Text, "User Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 60, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DisplayName = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME, ColumnType.Text, "Display Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 50, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Shown as a check box and read-only, like the other data columns.
            Grid_Columns.IsSecure = New GridColumn(MIRELIA.Common.DAL.Silos.RemoteServer.Fields.ISSECURE, ColumnType.CheckBox, "Secure?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '-- buttons
            Grid_Columns.EditRemoteServerButton = New GridColumn("GRID_EDITREMOTESERVERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                   True, False, False, False, Nothing, Nothing, Nothing, _securityGroup, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' After all the Grid_Columns assignments: the grid reaches its columns through them.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Constants.GRID,
                             GetType(Grid_Columns),
                             MIRELIA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID,
                             PermissionType.Enabled,
                             False, False, False,
                             False, False, False,
                             _securityGroup, False, Nothing,
                             Nothing, Nothing,
                             False, False)

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
            ' Runs last, once Tabs exists, and gives the strip this configuration for its custom
            ' key handlers.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Implements IFields, like the title label; the user-info label below does not, and only
        ''' View places it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Nullable; this screen sets it in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Holds GridTab as its only tab, with TAB_GRID as the default that Configuration selects
        ''' on Initialise.
        ''' </summary>
        Public Property Tabs As TabStrip

        '- Tabs
        Public Property GridTab As Tab

        '- Grid actions
        Public Property AddRemoteServerButton As Button

        '- Filters

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Shared, as on the other lists: the grid is given this type and reads the columns from it.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Hidden, with no caption or security group; its field is also the grid constructor's
            ''' third argument. Because these properties are Shared, every Fields constructor
            ''' overwrites them, so all instances and grids that read the type see the columns of
            ''' the latest one.
            ''' </summary>
            Public Shared Property RemoteServerID As GridColumn
            Public Shared Property AdminName As GridColumn
            Public Shared Property RemoteServerTypeName As GridColumn
            Public Shared Property ServerName As GridColumn
            Public Shared Property Port As GridColumn
            Public Shared Property UserName As GridColumn
            Public Shared Property DisplayName As GridColumn
            Public Shared Property IsSecure As GridColumn
            ''' <summary>
            ''' A button column pinned right and enabled; the Controller routes the grid's
            ''' ButtonClick event to BusinessLogic.Grid_ButtonClick.
            ''' </summary>
            Public Shared Property EditRemoteServerButton As GridColumn
        End Structure
    End Class

End Namespace
