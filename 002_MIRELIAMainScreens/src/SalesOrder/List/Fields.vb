' Builds the whole control set for a sales-order list screen in the constructor: header labels, a
' collapsible filter panel, the screen's filter inputs with their captions, an add button, a
' one-tab strip and a grid whose columns are Shared properties of the nested Grid_Columns
' structure. The constructor works in a fixed order: header and filter-panel controls, the tab,
' the screen filters, the columns, then the Grid and last the TabStrip. That order matters because
' the View Related dropdown holds references to three flag columns, and the Grid is given only the
' column type, so both must come after the column assignments. Because the columns are Shared,
' every Fields instance shares them, and each new instance replaces them. The configuration passed
' in is kept only to give the TabStrip its key handlers.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Menus
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrder.List

    ''' <summary>
    ''' Builds every label, button, filter control, grid column and tab for the sales-order list
    ''' screen in its constructor. The header and filter panel come first; the rest are specific
    ''' to this screen.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor. In this class it is read only by the TabStrip key-handler
        ''' call at the end of the constructor, so it must be assigned before that call runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only the title and subtitle labels are bound to IFields. Every other member here is
        ''' reachable only through the Fields type itself, so code that holds just an IFields sees
        ''' these two.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Its caption is built once from the current user's display name and role when the object
        ''' is created. It is not rebuilt afterwards by anything in this class.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable, but this screen always sets it in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' Holds a single tab, GridTab. It is created after the Grid at the very end of the
        ''' constructor, so it is Nothing until construction finishes.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        ''' <summary>
        ''' The properties from here on are specific to this screen.
        ''' </summary>
        Public Property AddSalesOrderButton As Button
        Public Property OrderTypeIDFilterComboBox As ComboBox
        Public Property OrderTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Client and supplier filters each come as a text box, a button and a label. Unlike the
        ''' combo boxes, the chosen ID is not the control's own value; it sits in the nullable
        ''' property that follows.
        ''' </summary>
        Public Property ClientIDFilterSelector As NonMaskedTextBox
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label
        Public Property SupplierIDFilterSelector As NonMaskedTextBox
        Public Property SupplierID As Integer?
        Public Property SupplierIDFilterSelector_Button As Button
        Public Property SupplierIDFilterSelector_Label As Label
        Public Property MachineIDFilterComboBox As ComboBox
        Public Property MachineIDFilterComboBox_Label As Label
        Public Property OrderStatusIDFilterComboBox As ComboBox
        Public Property OrderStatusIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The From and To pickers share the same display format and date bounds. Nothing in this
        ''' class checks that the From date precedes the To date.
        ''' </summary>
        Public Property FromDateFilterDatePicker As DateTimePickers.DatePicker
        Public Property FromDateFilterDatePicker_Label As Label
        Public Property ToDateFilterDatePicker As DateTimePickers.DatePicker
        Public Property ToDateFilterDatePicker_Label As Label

        Public Property Grid As Grid
        ''' <summary>
        ''' Holds only Shared properties, so no instance is ever needed and the values are common to
        ''' every Fields object. A second Fields constructor run overwrites every column assigned
        ''' here, including those an earlier screen's Grid was built from.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property IsAncillary As GridColumn
            Public Shared Property IsMachine As GridColumn
            Public Shared Property IsSparePart As GridColumn
            Public Shared Property MachineID As GridColumn
            Public Shared Property OrderStatusID As GridColumn
            Public Shared Property OrderTypeID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SerialNo As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property OrderTypeName As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property OrderNo As GridColumn
            Public Shared Property CustomerOrderNo As GridColumn
            Public Shared Property IsServiceExchangeText As GridColumn
            Public Shared Property OrderStatusName As GridColumn
            Public Shared Property OrderDateTime As GridColumn
            Public Shared Property OrderTotal As GridColumn

            ''' <summary>
            ''' These two are the only visible columns that are interactive rather than ReadOnly.
            ''' Both are pinned right, so they stay in view while the data columns scroll.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' Controls must exist before their ControlPermissions are touched, and the columns must
        ''' exist before the dropdown and the Grid that use them. That is why each block below keeps
        ''' its place in the order.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Assigned first and always to the same value, so the nullable AppScreenID is never
            ' Nothing after construction.
            AppScreenID = 465
            _cfg = configuration
            ' Title and subtitle differ only in font size and colour. The subtitle gets no caption
            ' here, so it stays blank until other code sets one.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Orders"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' All four filter-panel buttons share height 29, the same as AddSalesOrderButton. The
            ' collapse and expand pair use the opposite arrows "<<" and ">>".
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Bold 8-point text in a pale yellow given as red, green and blue components, set
            ' apart from the white panel labels.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

            ' Only these three filter-panel labels get an explicit design permission. The
            ' filter-panel buttons and header labels keep whatever default the library gives them.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Its Name "Grid" is the same string later passed as the TabStrip's second argument,
            ' so the two must change together.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Orders"}
            GridTab.ControlPermissions.SecurityGroup = "Sales"

            ' The only button here with IsDataAction set. It shares the "Sales" security group
            ' with the tab, the visible columns and most menu items.
            AddSalesOrderButton = New Button With {.Caption = "&Add Order", .Name = "AddSalesOrder", .Height = 29, .IsDataAction = True}
            AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
            ' Each filter input is flagged IsFilter, has height 23, and has a Name equal to its
            ' property name. No item list is loaded into the combo boxes here.
            OrderTypeIDFilterComboBox = New ComboBox With {.Name = "OrderTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            OrderTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            OrderTypeIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Order Type:"}
            OrderTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ' The client and supplier selectors use ReadOnly, where the other filters use
            ' Enabled. The selected IDs are held apart from the text in ClientID and
            ' SupplierID, which this constructor leaves as Nothing.
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The two selector buttons get a caption only: no Name, height or permission setting,
            ' unlike every other filter control in this block.
            ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}
            SupplierIDFilterSelector = New NonMaskedTextBox With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
            SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SupplierIDFilterSelector_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Supplier:"}
            SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}
            ' Built the same way as the order-type combo: IsFilter, height 23, Enabled design
            ' permission, with a white caption label.
            MachineIDFilterComboBox = New ComboBox With {.Name = "MachineIDFilterComboBox", .IsFilter = True, .Height = 23}
            MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MachineIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Machine:"}
            MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            OrderStatusIDFilterComboBox = New ComboBox With {.Name = "OrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            OrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            OrderStatusIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Status:"}
            OrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' Displays day/month/four-digit year. The bounds are given as strings in the same
            ' day-first layout, and the To picker repeats them exactly.
            FromDateFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "FromDateFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
            FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FromDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Order From Date:"}
            FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ToDateFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "ToDateFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
            ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ToDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Order To Date:"}
            ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled


            ' The six COLUMN_ housekeeping columns use literal names rather than
            ' SalesOrder_List.Fields constants. All are Hidden with no caption; only the error
            ' button gets a width (21) and is pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These ID and flag columns are Hidden with no caption. They carry per-row values
            ' such as the IDs and the three flags the View Related menu reads.
            Grid_Columns.ClientID = New GridColumn(SalesOrder_List.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Typed CheckBox, unlike the Integer ID columns. These three objects are passed by
            ' reference into the View Related menu items below, so they must be assigned before
            ' that list is built.
            Grid_Columns.IsAncillary = New GridColumn(SalesOrder_List.Fields.ISANCILLARY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsMachine = New GridColumn(SalesOrder_List.Fields.ISMACHINE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsSparePart = New GridColumn(SalesOrder_List.Fields.ISSPAREPART, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineID = New GridColumn(SalesOrder_List.Fields.MACHINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderStatusID = New GridColumn(SalesOrder_List.Fields.ORDERSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderTypeID = New GridColumn(SalesOrder_List.Fields.ORDERTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Grid constructor later names this same field as its row key, so this hidden
            ' column must stay in the set.
            Grid_Columns.SalesOrderID = New GridColumn(SalesOrder_List.Fields.SALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SerialNo = New GridColumn(SalesOrder_List.Fields.SERIALNO, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New GridColumn(SalesOrder_List.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(SalesOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The visible data columns all share ReadOnly permission, a caption and the "Sales"
            ' security group. The first six leave the width slot as Nothing, while the order date
            ' and total give 140 and 90.
            Grid_Columns.OrderTypeName = New GridColumn(SalesOrder_List.Fields.ORDERTYPENAME, ColumnType.Text, "Order Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(SalesOrder_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderNo = New GridColumn(SalesOrder_List.Fields.ORDERNO, ColumnType.Text, "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CustomerOrderNo = New GridColumn(SalesOrder_List.Fields.CUSTOMERORDERNO, ColumnType.Text, "Customer Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbNewLine splits the caption so the header shows "Service" above "Exchange?".
            Grid_Columns.IsServiceExchangeText = New GridColumn(SalesOrder_List.Fields.ISSERVICEEXCHANGETEXT, ColumnType.Text, "Service" & vbNewLine & "Exchange?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderStatusName = New GridColumn(SalesOrder_List.Fields.ORDERSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Centred, with the same format string in both format slots: abbreviated weekday,
            ' two-digit day, abbreviated month name and four-digit year.
            Grid_Columns.OrderDateTime = New GridColumn(SalesOrder_List.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            ' "c2" is the standard .NET currency format with two decimal places, so values show
            ' with the culture's currency symbol, right-aligned.
            Grid_Columns.OrderTotal = New GridColumn(SalesOrder_List.Fields.ORDERTOTAL, ColumnType.Integer, "Order Total", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Uses a literal name rather than a SalesOrder_List.Fields constant. It is the only
            ' column here with the seventh argument set to True.
            Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is in the "Universal Full Access" group, while each menu item carries
            ' its own group: "Machines" for the machine item and "Sales" for the other two. Each
            ' item's last argument is the flag column object assigned above, read at this moment.
            ' If these items were built before those assignments, they would hold Nothing.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of DropDownButtonMenuItem) From {
            New DropDownButtonMenuItem("GRID_VIEWSPAREPARTBUTTON", "Spare Part >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSparePart),
            New DropDownButtonMenuItem("GRID_VIEWMACHINEBUTTON", "Machine >>", Nothing, "GridDropdownButton", "Machines", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsMachine),
            New DropDownButtonMenuItem("GRID_VIEWANCILLARYEQUIPMENTBUTTON", "Ancillary >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsAncillary)
            }, Nothing, Nothing, Nothing)

            ' Grid receives only the Grid_Columns type, not the column objects. The shared
            ' properties assigned above are what it has to work from, so every column must be
            ' built before this call. The row key is the SALESORDERID field, which is also
            ' declared as a Hidden column.
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrder_List.Fields.SALESORDERID, PermissionType.Enabled, False, False, True, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)
            ' GridTab is the only tab, and "Grid" matches its Name. It is built after the Grid so
            ' the tab strip is the last control created.
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' The only place _cfg is used. Calling it here means the handlers are installed once
            ' the tab strip exists, at the close of construction.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
