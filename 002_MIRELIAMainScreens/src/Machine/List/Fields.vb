' Builds every control a machine list screen shows, all in one constructor. These are the header
' labels, a collapsible filter panel with client, order number and search inputs, three action
' buttons, and a read-only grid whose columns are defined in the nested Grid_Columns structure.
' The column objects go into the structure's Shared properties first. Only then is the grid
' created from GetType(Grid_Columns), keyed on the machine ID field, and its single tab is wrapped
' in a tab strip. The configuration passed in is kept only to register key handlers on that strip.
' Because the column properties are Shared, each new instance replaces the column objects that
' every other instance sees through Grid_Columns.
Namespace Machine.List
    ''' <summary>
    ''' Holds the screen's controls as public settable properties. The constructor fills all of them
    ''' except ClientID, so after construction ClientID is the only reference-typed property still
    ''' Nothing.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The configuration handed to the constructor. Its only use here is the call to
        ''' Tabs.UseCustomKeyHandlers at the end of the constructor, and being ReadOnly it cannot be
        ''' swapped after construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The header and filter panel members every list screen has.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' The subtitle gets a font and a colour in the constructor but no caption, so any text it
        ''' shows must be assigned by other code.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' From here on no property carries an Implements clause; in this class only the title and
        ''' subtitle labels are bound to IFields members.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Starts with an empty caption and a ReadOnly design permission. Nothing in this class
        ''' writes to it after construction, so any validation text is set from outside.
        ''' </summary>
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The auto-property initializer runs before the constructor body, so every instance starts
        ''' with 474. Being Integer?, it can later be set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 474

        ''' <summary>
        ''' Created near the end of the constructor, after GridTab, because the strip is built from
        ''' a list that must already contain that tab.
        ''' </summary>
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property AddSalesOrderButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ExportMachineReportButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ExportMachineExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' A separate nullable value beside the selector text box. The constructor never assigns
        ''' it, so it stays Nothing until other code sets it.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OrderNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' No control is created for this flag in the constructor; as a plain Boolean it starts
        ''' False.
        ''' </summary>
        Public Property IsConfirmedOrderFilter As Boolean

        ''' <summary>
        ''' Assigned only after every Grid_Columns property has been set, because the grid is given
        ''' that structure's type rather than a list of columns.
        ''' </summary>
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' The order of steps below matters. Labels and buttons come first, then the column
        ''' definitions, then the grid that takes GetType(Grid_Columns), then the tab strip holding
        ''' GridTab, and last the key handlers that need both the strip and the configuration.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Title and subtitle differ only in font size (14 against 12) and colour. Only the
            ' title gets a fixed caption here.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Machines"}
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is concatenated once from the current user's display name and role, so
            ' it is a snapshot. For example, a display name "A" with role "B" gives "A - B", and a
            ' later change of current user does not update it. AutoSize is off, so the label keeps
            ' the size the layout gives it, and TopRight alignment puts the text in that box's top
            ' right corner.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The expanded and collapsed labels share the "Filters" caption, the 14pt font and
            ' white text. Only the collapsed one gets vertical text orientation.
            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            ' All four filter panel buttons are 29 high, the same height given to the three action
            ' buttons below. The collapse and expand buttons differ only in caption direction.
            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' Uses a smaller bold 8pt font and its own colour, and its caption is explicitly set
            ' to an empty string rather than left at the control's default.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only the three static labels get a ReadOnly design permission here; the filter panel
            ' buttons keep whatever default permission the button control has.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]

            ' The Name "Grid" is the same string later passed to the TabStrip constructor
            ' alongside the tab list, so renaming one without the other breaks that match.
            GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Machines"}
            ' The tab is placed in the "Machines" security group, the same group used by the
            ' export buttons, the visible columns and the grid itself.
            GridTab.ControlPermissions.SecurityGroup = "Machines"
            ' The only action button with IsDataAction True and the only control in the "Sales"
            ' security group rather than "Machines". The two export buttons below both set
            ' IsDataAction False.
            AddSalesOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add &Order", .Name = "AddSalesOrder", .Height = 29, .IsDataAction = True}
            AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
            ' The Name values of the two export buttons differ only by the word "Export" in the
            ' middle, so any lookup by Name must use the exact string.
            ExportMachineReportButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "E&xport Machines Report", .Name = "ExportMachineReport", .Height = 29, .IsDataAction = False}
            ExportMachineReportButton.ControlPermissions.SecurityGroup = "Machines"
            ExportMachineExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Export M&achine List", .Name = "ExportMachineExportReport", .Height = 29, .IsDataAction = False}
            ExportMachineExportReportButton.ControlPermissions.SecurityGroup = "Machines"

            ' The client selector and its label are ReadOnly (the client is chosen with >>). The
            ' order number and search boxes below are typed into, so they are Enabled.
            ClientIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ' Unlike every other button here it gets neither a Name nor a Height, so both stay at
            ' the button control's defaults.
            ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>"}

            ' Each filter text box is flagged IsFilter, is 23 high, carries a Name equal to its
            ' property name, and has a separate label with its own permission.
            OrderNoFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OrderNoFilterTextBox", .IsFilter = True, .Height = 23}
            OrderNoFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            OrderNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Order No:"}
            OrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]

            DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]

            ' The six COLUMN_ bookkeeping columns are named by literal strings rather than list
            ' field constants. All are Text typed, Hidden, unpinned and carry no caption or group.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from its five siblings in two arguments: 21 in the fourth position and
            ' pinning to the left. It is still Hidden like the rest.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from the MIRELIA.Common.DAL.Silos.Machine_List.Fields
            ' constants, so they follow that list's field names. A renamed field there must match
            ' what the list actually returns.
            Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column declared with the CheckBox column type.
            Grid_Columns.IsConfirmedOrder = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.ISCONFIRMEDORDER, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.MACHINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible columns all share one pattern: a caption, ReadOnly, a numeric
            ' argument (202, 50, 100, 100, 30) and the "Machines" group. The grid itself is
            ' ReadOnly, so these permissions apply inside a read-only grid.
            Grid_Columns.MachineModelName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.MACHINEMODELNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Machine Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 202, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SerialNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.SERIALNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineControlSystemName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.MACHINECONTROLSYSTEMNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Machine Control System", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.CLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.ORDERNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Order No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The remaining data columns are Hidden, carry no caption, numeric argument or group,
            ' and are all declared Text. This includes the three date fields, which are not given
            ' a date column type.
            Grid_Columns.SaleTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.SALETYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.SUPPLIERNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.WarrantyStartDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.WARRANTYSTARTDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.WarrantyEndDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.WARRANTYENDDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.InstallationDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.INSTALLATIONDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.InstallationPack = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.INSTALLATIONPACK, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SpecificationDetails = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Machine_List.Fields.SPECIFICATIONDETAILS, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit button column has a literal name, the Button column type, and ">>" where
            ' the visible columns carry their caption. It also has 29 in the fourth argument,
            ' right pinning, and the only True among the four boolean arguments, with the
            ' "Machines" group.
            Grid_Columns.EditMachineButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITMACHINEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.[ReadOnly], True, False, False, False, Nothing, Nothing, Nothing, "Machines", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives the column structure as a type, so the Shared column properties are all
            ' filled before this call. The key field is the MachineID constant, the permission is
            ' ReadOnly, and the group is "Machines", matching the tab and the visible columns.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), MIRELIA.Common.DAL.Silos.Machine_List.Fields.MACHINEID, CloudStreet.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, False, False, "Machines", False, Nothing, Nothing, Nothing, False, False)

            ' The tab list holds only GridTab, and the "Grid" argument is the same string as
            ' GridTab's Name.
            Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

            ' Runs last, after the strip exists. This is the only place the stored configuration
            ' is used.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Friend limits it to this assembly. All its members are Shared properties, so it carries
        ''' no per-instance data; it is a named set of column slots whose type the grid is given.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsConfirmedOrder As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' MachineID is the column whose field constant also serves as the grid's key field.
            ''' </summary>
            Public Shared Property MachineID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property MachineModelName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SerialNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property MachineControlSystemName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SaleTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property WarrantyStartDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property WarrantyEndDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property InstallationDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property InstallationPack As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SpecificationDetails As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Filled last in the constructor, just before the grid is created from this
            ''' structure's type.
            ''' </summary>
            Public Shared Property EditMachineButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class
End Namespace
