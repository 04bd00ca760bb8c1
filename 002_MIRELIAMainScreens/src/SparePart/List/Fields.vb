' Builds, but does not lay out or load, the controls for a list screen of spare-part sales order
' lines. The screen has a header, a collapsible filter panel, an add-order button and one grid
' inside a single tab. The constructor creates every control in a fixed order: header and
' filter-panel controls, the tab and button, the filter inputs, the shared grid column
' definitions, the grid that reads those columns, and finally the tab strip. Fields, columns, the
' grid and the tab strip are named after the SalesOrderLine_SparePartList field constants. Access
' is set through ControlPermissions, using either a design permission type or the "Sales" security
' group.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Controls.Buttons
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.TreeViews
Imports CloudStreet.WinForms.Layout.Ribbon
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Forms
Imports CloudStreet.WinForms.Controls.RichTextEditor
Imports CloudStreet.WinForms.Helpers

Namespace SparePart.List
    ''' <summary>
    ''' Holds the screen's controls as public properties so other code can place them and wire their
    ''' events. Only the two header title properties are mapped to IFields members; the rest are
    ''' plain properties.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields


        ''' <summary>
        ''' Assigned once in the constructor and read only by the final UseCustomKeyHandlers call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle labels above, this label does not implement an IFields
        ''' member, so code that sees only the interface cannot reach it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Starts at 473 and can be reassigned; nothing in this class reads it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 473

        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' The only tab in Tabs. Its Name "Grid" is the same string passed as the second TabStrip
        ''' argument.
        ''' </summary>
        Public Property GridTab As Tab
        Public Property AddSalesOrderButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property ClientIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' The constructor never assigns this, so it stays Nothing until other code sets it. It is
        ''' separate from the text shown in ClientIDFilterSelector.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MachineRangeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property MachineRangeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MachineIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property MachineIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FromDateFilterDatePicker As DatePicker
        Public Property FromDateFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ToDateFilterDatePicker As DatePicker
        Public Property ToDateFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Every member is Shared, so these column objects belong to the type, not to one Fields
        ''' instance. Each new Fields replaces all of them, and any earlier instance then sees the
        ''' newer columns. The grid is given this type rather than column values, so every column
        ''' must be assigned before the grid is constructed.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property MachineID As GridColumn
            Public Shared Property MachineRangeID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property PartCode As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PartName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OrderDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierUnitPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CustomerUnitPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property MachineModelName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SerialNumber As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryOptionName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditSalesOrderLineButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Order matters here: the columns are built before Grid, because Grid takes
        ''' GetType(Grid_Columns), and Tabs is built before UseCustomKeyHandlers is called on it.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration


            ' The title caption is fixed text. The subtitle below gets no caption, so it shows
            ' nothing until one is assigned.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "Spare Parts"
            }

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is read from WFSV.CurrentUser once, at construction, so later changes to
            ' that user are not reflected. With AutoSize off, the TopRight alignment places the
            ' text inside whatever size the label is later given.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Two labels carry the same "Filters" caption, one for each filter-panel state; they
            ' differ only in orientation.
            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White
            }

            ' Vertical orientation lets this caption fit a narrow strip when the panel is
            ' collapsed.
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }
            ' The "<<" and ">>" pair, like the two labels above, serve the collapsed and expanded
            ' panel states. All filter-panel buttons and AddSalesOrderButton share a height of 29,
            ' while the filter inputs use 23.
            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' In the WinForms convention the ampersand marks the next letter as an access key,
            ' giving F for Filter and l for Clear, so the two do not clash.
            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption and bold 8-point text. The three-argument FromArgb call
            ' gives a fully opaque colour, unlike the white used by the other filter labels.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }
            ' Only these three filter-panel labels get a design permission; the header labels and
            ' filter-panel buttons are left at whatever the control types default to.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' This tab and AddSalesOrderButton both use the "Sales" security group, as do the grid
            ' and its visible columns. Renaming the group means changing every occurrence.
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Spare Parts"}
            GridTab.ControlPermissions.SecurityGroup = "Sales"
            ' IsDataAction is set on this button only; no other button in the class sets it.
            AddSalesOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
                .Caption = "&Add Order",
                .Name = "AddSalesOrder",
                .Height = 29,
                .IsDataAction = True
            }
            AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"

            ' Only the client selector and its label get PermissionType.ReadOnly for design. The
            ' other filter controls use Enabled.
            ClientIDFilterSelector = New NonMaskedTextBox() With {
                .Name = "ClientIDFilterSelector",
                .IsFilter = True,
                .Height = 23
            }
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Client:"
            }
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' This button shares the ">>" caption with FilterPanelExpandButton but sets no
            ' permission and no height, so both come from the control's defaults.
            ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}

            ' Each filter input is created with a Name, IsFilter = True and height 23, and then
            ' paired with a white caption label. The input and its label get the same design
            ' permission.
            MachineRangeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "MachineRangeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            MachineRangeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MachineRangeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Machine Range:"
            }
            MachineRangeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            MachineIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "MachineIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MachineIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Machine:"
            }
            MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Both bounds are written as "01/01", which reads the same whether CDate parses
            ' day-first or month-first. The limits therefore do not depend on the current
            ' culture's date order, unlike FormatString, which always shows day, month and year.
            FromDateFilterDatePicker = New DatePicker() With {
                .Name = "FromDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }
            FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FromDateFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Order From Date:"
            }
            FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Uses the same format and limits as the From picker. Nothing in this constructor
            ' links the two pickers or checks that From comes before To.
            ToDateFilterDatePicker = New DatePicker() With {
                .Name = "ToDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }
            ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ToDateFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Order To Date:"
            }
            ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' A plain text filter like ClientIDFilterSelector, but with Enabled rather than
            ' ReadOnly design permission.
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Search:"
            }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' These row state columns use literal names rather than DAL field constants. They are
            ' Hidden and pass no caption.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only row-state column that passes a number (21) in the fourth argument
            ' and is pinned Left instead of None. It sits on the opposite side from the edit
            ' button column, which is pinned Right.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns take their names from the SalesOrderLine_SparePartList field
            ' constants, so they follow any rename in that list. They are Hidden and have no
            ' caption.
            Grid_Columns.ClientID = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.CLIENTID, Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineID = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.MACHINEID, Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineRangeID = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.MACHINERANGEID, Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.SALESORDERLINEID, Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible data columns share a pattern: a caption, ReadOnly permission and "Sales"
            ' in the fourteenth argument. Each passes a number either in the fourth argument or in
            ' the eleventh (here 50), never in both. For example, OrderDateTime passes 140 in the
            ' fourth, while MachineModelName passes 202 in the eleventh.
            Grid_Columns.PartCode = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.PARTCODE, Grids.ColumnType.Text, "Part Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PartName = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.PARTNAME, Grids.ColumnType.Text, "Part Description", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.CLIENTNAME, Grids.ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderNo = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.ORDERNO, Grids.ColumnType.Text, "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Declared as a Text column but given the same .NET date pattern twice. That pattern
            ' shows an abbreviated day name, a two-digit day, an abbreviated month name and a
            ' four-digit year, centred in the cell.
            Grid_Columns.OrderDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.ORDERDATETIME, Grids.ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            ' The vbCrLf splits the caption over two lines. The standard "c2" format shows a value
            ' with the current culture's currency symbol and two decimals, so 12.5 appears as
            ' 12.50 with that symbol. Right alignment lines up the decimal places down the column.
            Grid_Columns.SupplierUnitPrice = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.SUPPLIERUNITPRICE, Grids.ColumnType.Decimal, "Supplier" & vbCrLf & "Unit Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Matches SupplierUnitPrice in type, width argument, alignment and format, so the two
            ' prices display side by side in the same style.
            Grid_Columns.CustomerUnitPrice = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.CUSTOMERUNITPRICE, Grids.ColumnType.Decimal, "Customer" & vbCrLf & "Unit Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.MachineModelName = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.MACHINEMODELNAME, Grids.ColumnType.Text, "Machine Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 202, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SerialNumber = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.SERIALNUMBER, Grids.ColumnType.Text, "Serial Number", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryOptionName = New GridColumn(MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.DELIVERYOPTIONNAME, Grids.ColumnType.Text, "Delivery Option", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the data columns, its name is a literal rather than a DAL field constant. It
            ' is the only column of Button type, the only one with Enabled permission, and the
            ' only one passing True as the seventh argument. It is pinned Right with ">>" as its
            ' caption.
            Grid_Columns.EditSalesOrderLineButton = New GridColumn("GRID_EDITSALESORDERLINEBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The third argument is the same SALESORDERLINEID constant used by the hidden
            ' SalesOrderLineID column. Renaming that field in the DAL list therefore changes both
            ' together.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), MIRELIA.Common.DAL.Silos.SalesOrderLine_SparePartList.Fields.SALESORDERLINEID, PermissionType.Enabled, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)
            ' The tab strip receives a one-element list containing GridTab, and "Grid" matches
            ' GridTab's Name. Changing either string alone leaves them out of step.
            Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

            ' Must stay after Tabs is assigned, because it calls into the new tab strip with the
            ' configuration stored in _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)


        End Sub


    End Class
End Namespace
