Namespace Action.List

    ''' <summary>
    ''' Builds every control of the Internal Tasks list (open contact-log actions) once, in the
    ''' constructor. The caller's
    ''' configuration is kept only to hand it to the tab strip's key handlers.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields
        ''' <summary>
        ''' ReadOnly, so only this constructor sets it. Configuration.Initialise builds Fields
        ''' before DataBinder, BusinessLogic, Controller and View, so the Configuration is the only
        ''' screen object that exists while this runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' These columns are Shared, so building a second Fields replaces the column objects every
        ''' instance sees. The Grid is given only this type, so the columns it can find are whatever
        ''' these properties hold when it is built. That is why they are all assigned before the
        ''' Grid.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The status column names, such as COLUMN_ISVALID, are also the names
            ''' DataBinder.Refresh_Grid gives the data columns it adds to each fetched table. It
            ''' reads them back through these properties, so grid and data stay matched under a
            ''' rename.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Refresh_Grid adds no data column for this one. It only sets its
            ''' DesignPermissionType: ReadOnly when error rows remain in the grid after a merge, and
            ''' Disabled otherwise.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Holds the save error text. A fresh row gets an empty string, while a merged error
            ''' row carries its own text in through ItemArray.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Refresh_Grid reads this as Integer? to merge failed rows, so a row with no ID is
            ''' told apart from a numbered one. The Grid uses the same field name as its key.
            ''' </summary>
            Public Shared Property ContactLogID As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ClientID, SupplierID and TrafficLightID are built with only a name and an Integer
            ''' type, with no caption, width or security group.
            ''' </summary>
            Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompanyName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ContactName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property Subject As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionByUserInitials As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionPriorityName As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The four button columns are pinned right and Enabled, and each is tied to the
            ''' security group given as its last argument.
            ''' </summary>
            Public Shared Property EditContactLog_ClientButton As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditContactLog_SupplierButton As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditClientButton As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditSupplierButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
        ''' <summary>
        ''' Both header labels implement IFields members, so code holding only the interface can
        ''' reach them. HeaderPanelUserInfoLabel is not part of it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Controller wires this to ClearFilterButton_Click, and the Filter button below to
        ''' FilterButton_Click.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' DataBinder.RefreshMainFilters sets its ModalPermissionType from Filters_IsValid after
        ''' each filter reload.
        ''' </summary>
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Configuration.SelectFirstFilter starts its tab-stop search just after this button, so
        ''' moving it within the expanded filter panel changes which control gets first focus.
        ''' </summary>
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Controller wires its Click to ExpandFilterButton_Click, and the collapse button's Click
        ''' to CollapseFilterButton_Click.
        ''' </summary>
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
                ''' <summary>
                ''' Configuration drives this strip. Refresh wraps its work in SuspendDrawing and
                ''' ResumeDrawing and reads SelectedTab, Initialise and Refresh call
                ''' SelectDefaultTab, and SelectNext and SelectPrevious pass through to it.
                ''' </summary>
                Public Property [Tabs] As CloudStreet.WinForms.Layout.Tabs.TabStrip
        ''' <summary>
        ''' Configuration.Refresh compares SelectedTab with this tab's Name, "Grid", to decide
        ''' whether to fetch grid data, so a rename must be made there as well.
        ''' </summary>
        Public Property [GridTab] As CloudStreet.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Controller wires the Click of each add button to its own BusinessLogic handler, and
        ''' Configuration.ApplyInitialPermissions applies the permission type of both.
        ''' </summary>
        Public Property [AddContactLog_ClientButton] As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property [AddContactLog_SupplierButton] As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Its SelectedValue is the only argument DataBinder.Refresh_Grid passes to
        ''' ContactLog_ActionList.Get. RefreshMainFilters loads its list from the ActionFilter data
        ''' with the ACTIONFILTERID and ACTIONFILTERNAME fields. Before initialisation, it sets the
        ''' value to Nothing and then to ActionFilter.All.
        ''' </summary>
        Public Property [ActionFilterIDFilterComboBox] As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This label gets a caption and a design permission type, but no Name.
        ''' </summary>
        Public Property [ActionFilterIDFilterComboBox_Label] As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Controller wires ButtonClick and RowDoubleClick to BusinessLogic. ShowScreen clears the
        ''' grid, and Refresh_Grid fills it through RefreshGrid after merging and clearing
        ''' ErrorData.
        ''' </summary>
        Public Property [Grid] As CloudStreet.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Controls are built in a fixed order: header and filter controls, the tab, the add
        ''' buttons and combo box, every grid column, then the Grid and last the tab strip. The last
        ''' two each take objects built before them.
        ''' </summary>
        Public Sub New(ByVal [configuration] As Configuration)
            ' This must be stored before the tab strip is built at the end, which passes it to
            ' UseCustomKeyHandlers.
            _cfg = configuration
            ' The caption repeats the ScreenTitle set in Configuration.Initialise and the GridTab
            ' caption, and each of the three is set on its own.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Internal Tasks"
            }

            ' It gets only a font and colour here, and no caption is set.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The caption is read from the current user only once, at construction, so a later
            ' change of user does not update it. AutoSize is off so the TopRight alignment places
            ' the text inside the label's fixed width.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25),
                .ForeColor = System.Drawing.Color.White,
                .TextAlignment = System.Drawing.ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White
            }

            ' This shares the caption with the expanded label, so both panel states read
            ' "Filters". Here the text runs vertically.
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }

            ' Every Button built in this constructor has a Height of 29.
            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29
            }

            ' Its Click goes to ExpandFilterButton_Click. Configuration.Refresh calls
            ' App.MainForm.ExpandFilterPanel or CollapseFilterPanel directly after each refresh,
            ' without going through either button.
            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
            }

            ' The "&" marks the next letter as the access key. F, L, C and S must stay distinct on
            ' this screen.
            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with an empty caption, in its own font and a colour given as RGB values
            ' rather than a named colour.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
            }

            ' The filter labels and inputs get a design permission type but no security group; the
            ' tab, the grid and its columns are tied to "Actions", the add and edit buttons to
            ' "Contact Log" and the jumps to "Clients" or "Suppliers".
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            ' The name "Grid" is repeated as the tab strip's second argument below, so renaming
            ' one means renaming the other.
            GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
                .Name = "Grid",
                .Caption = "Internal Tasks"
            }
            ' Configuration.ApplyInitialPermissions calls ApplyPermissionType on the tab once its
            ' group is set.
            GridTab.ControlPermissions.SecurityGroup = "Actions"

            ' IsDataAction is True on the two add buttons and on no other control built here. Each
            ' Name drops the word Button from its property name.
            AddContactLog_ClientButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "Add &Client Contact Log",
                .Name = "AddContactLog_Client",
                .Height = 29,
                .IsDataAction = True
            }
            ' Both add buttons share the Contact Log group with the two log button columns in the
            ' grid.
            AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Contact Log"

            AddContactLog_SupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "Add &Supplier Contact Log",
                .Name = "AddContactLog_Supplier",
                .Height = 29,
                .IsDataAction = True
            }
            AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Contact Log"

            ' IsFilter is True on this control only. Controller wires SelectedValueChanged to
            ' ActionFilterIDFilterComboBox_SelectedValueChanged.
            ActionFilterIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "ActionFilterIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' FILTER_PANEL_DATA.IsValid checks the cached filter list only while this combo box's
            ' CurrentPermissionType is Enabled.
            ActionFilterIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            ' The label and the combo box are separate properties, with nothing linking them here
            ' but their names.
            ActionFilterIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Actions Due:"
            }
            ActionFilterIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            ' These six status and error columns are all created as Hidden.
            Grid_Columns.COLUMN_ISVALID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ISVALID",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            ' These three pair with Boolean data columns added by Refresh_Grid, and
            ' COLUMN_ERRORTEXT pairs with a String one.
            Grid_Columns.COLUMN_HASCHANGED =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_HASCHANGED",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            Grid_Columns.COLUMN_ISDELETED =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ISDELETED",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            Grid_Columns.COLUMN_ERRORFLAG =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ERRORFLAG",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            ' The error button column keeps a width of 21 and a left pin even though it is Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ERRORBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    Nothing,
                    21,
                    Telerik.WinControls.UI.PinnedColumnPosition.Left
                )

            Grid_Columns.COLUMN_ERRORTEXT =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ERRORTEXT",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            ' Data column names come from the ContactLog_ActionList field constants.
            Grid_Columns.ContactLogID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.CONTACTLOGID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            Grid_Columns.ClientID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.CLIENTID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            Grid_Columns.SupplierID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.SUPPLIERID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            Grid_Columns.TrafficLightID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.TRAFFICLIGHTID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            ' Shown through the named formatString argument: two-digit day, short month name and
            ' four-digit year.
            Grid_Columns.ActionDate =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.ACTIONDATE,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Action Due",
                    90,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Actions",
                    formatString:="dd MMM yyyy"
                )

            ' CompanyName, ContactName and Subject leave the width argument Nothing and give a
            ' number in the eleventh position. ActionDate, ActionByUserInitials and
            ' ActionPriorityName do the reverse.
            Grid_Columns.CompanyName =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.COMPANYNAME,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Client / Supplier",
                    Nothing,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    60,
                    Nothing,
                    Nothing,
                    "Actions"
                )

            Grid_Columns.ContactName =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.CONTACTNAME,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Contact",
                    Nothing,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    40,
                    Nothing,
                    Nothing,
                    "Actions"
                )

            Grid_Columns.Subject =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.SUBJECT,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Subject",
                    Nothing,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    80,
                    Nothing,
                    Nothing,
                    "Actions"
                )

            Grid_Columns.ActionByUserInitials =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.ACTIONBYUSERINITIALS,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Action By",
                    70,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Actions"
                )

            Grid_Columns.ActionPriorityName =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.ACTIONPRIORITYNAME,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Priority",
                    80,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Actions"
                )

            ' A row is a client's or a supplier's log entry; the buttons of the other kind do nothing on it.
            Grid_Columns.EditContactLog_ClientButton =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "GRID_EDITCONTACTLOG_CLIENTBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
                    "Client Log",
                    75,
                    Telerik.WinControls.UI.PinnedColumnPosition.Right,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    True,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Contact Log"
                )

            ' The seventh argument is True on the four button columns and False on every data
            ' column that passes it.
            Grid_Columns.EditContactLog_SupplierButton =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "GRID_EDITCONTACTLOG_SUPPLIERBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
                    "Supplier Log",
                    85,
                    Telerik.WinControls.UI.PinnedColumnPosition.Right,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    True,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Contact Log"
                )

            ' BusinessLogic.Grid_ButtonClick receives clicks from all four button columns, since
            ' Controller wires that one handler to the Grid's ButtonClick.
            Grid_Columns.EditClientButton =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "GRID_EDITCLIENTBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
                    "Client >>",
                    70,
                    Telerik.WinControls.UI.PinnedColumnPosition.Right,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    True,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Clients"
                )

            ' The two edit-record columns name Clients and Suppliers as their groups, apart from
            ' the Contact Log group of the two log columns.
            Grid_Columns.EditSupplierButton =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "GRID_EDITSUPPLIERBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
                    "Supplier >>",
                    80,
                    Telerik.WinControls.UI.PinnedColumnPosition.Right,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    True,
                    False,
                    False,
                    False,
                    Nothing,
                    Nothing,
                    Nothing,
                    "Suppliers"
                )

            ' The key field is the log entry's ID.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(
                    "Grid",
                    GetType(Grid_Columns),
                    MIRELIA.Common.DAL.Silos.ContactLog_ActionList.Fields.CONTACTLOGID,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    False,
                    False,
                    False,
                    False,
                    False,
                    False,
                    "Actions"
                )
            ' GridTab is the only tab, and "Grid" matches its Name.
            Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {
                    GridTab
                }, "Grid")
            ' Runs last, after Tabs exists, so the strip's key handlers receive the Configuration
            ' that owns this Fields.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
