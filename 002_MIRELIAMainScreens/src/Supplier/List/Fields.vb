' Builds the controls for a supplier list screen: header labels, a collapsible filter panel, a
' region combo box and a search text box flagged as filters, an Add Supplier button, and a grid
' inside a single tab. All of this happens in the constructor. It styles each control and sets its
' permission settings. It then fills the nested column structure, builds the grid from that
' structure's type, and wraps the grid tab in a tab strip. The configuration passed in is kept and
' handed to the tab strip's key handler setup as the last step.
Namespace Supplier.List

    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields
        ''' <summary>
        ''' Assigned first in the constructor and read only at its end, by
        ''' Tabs.UseCustomKeyHandlers, so that call always sees the configuration given to this
        ''' instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The Grid constructor is given this structure's type, not an instance. Because every
        ''' property here is Shared, each new Fields replaces the columns for all code that reads
        ''' this type, including grids built by earlier instances.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ columns use literal names and are created as Text columns. Only
            ''' COLUMN_ERRORBUTTON passes more than a name and a type.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' These three take their names from the Supplier_List.Fields constants, so the column
            ''' names match those field names.
            ''' </summary>
            Public Shared Property MainRegionID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditSupplierButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
        ''' <summary>
        ''' Only the two title labels implement IFields members. The other public properties are
        ''' reachable only through this class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Set to 470 by the property initializer, before the constructor body runs. Being
        ''' nullable, it can later be set to Nothing.
        ''' </summary>
        Public Property [AppScreenID] As Integer? = 470
        Public Property [Tabs] As CloudStreet.WinForms.Layout.Tabs.TabStrip
        Public Property [GridTab] As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property [AddSupplierButton] As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property [MainRegionIDFilterComboBox] As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property [MainRegionIDFilterComboBox_Label] As CloudStreet.WinForms.Controls.Labels.Label
        Public Property [DBSearchTextFilterTextBox] As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property [DBSearchTextFilterTextBox_Label] As CloudStreet.WinForms.Controls.Labels.Label
        Public Property [Grid] As CloudStreet.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Steps run in a fixed order. _cfg is stored before it is used at the end. Every
        ''' Grid_Columns property is assigned before the Grid is created, so they are all set by the
        ''' time the grid receives the structure's type. GridTab exists before the TabStrip list is
        ''' built from it.
        ''' </summary>
        Public Sub New(ByVal [configuration] As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Suppliers"
            }

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The caption is read once from the current user at construction. A later change to
            ' that user's name or role does not update the label. AutoSize is off, so the label
            ' keeps its set size and its text sits top-right.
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

            ' Same caption and font as the expanded label, but the text is drawn vertically.
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }

            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
            }

            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with an empty caption. The three-argument FromArgb gives a fully opaque
            ' colour.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
            }

            ' These three filter-panel labels get an explicit Enabled design permission, like the
            ' filter inputs and their labels below. The header labels and the filter panel buttons
            ' are given none here.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            ' The tab's Name, "Grid", is the same string passed beside the tab list to the
            ' TabStrip constructor at the end.
            GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
                .Name = "Grid",
                .Caption = "Suppliers"
            }
            ' "Suppliers" is the security group shared by this tab, the Add button, the
            ' SupplierName and edit button columns, and the grid itself.
            GridTab.ControlPermissions.SecurityGroup = "Suppliers"

            ' Unlike the filter panel buttons, this one has a Name and is marked as a data action.
            AddSupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "&Add Supplier",
                .Name = "AddSupplier",
                .Height = 29,
                .IsDataAction = True
            }
            AddSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"

            ' Flagged as a filter; no items are set here. Height 23 matches the search text box.
            MainRegionIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "MainRegionIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            MainRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            MainRegionIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Region:"
            }
            MainRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Search:"
            }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Grid_Columns.COLUMN_ISVALID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ISVALID",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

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

            ' The only status column given more arguments: Nothing in the third slot, 21 in the
            ' fourth, and it is pinned left.
            Grid_Columns.COLUMN_ERRORBUTTON =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ERRORBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    Nothing,
                    21,
                    Telerik.WinControls.UI.PinnedColumnPosition.Left
                )

            ' Like the other status columns, it is created with only a name and the Text type.
            Grid_Columns.COLUMN_ERRORTEXT =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "COLUMN_ERRORTEXT",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text
                )

            ' Typed Integer, like SupplierID, while SupplierName is Text.
            Grid_Columns.MainRegionID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.Supplier_List.Fields.MAINREGIONID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            Grid_Columns.SupplierID =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERID,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Integer
                )

            ' Uses the full argument list. "Supplier" goes in the third slot, the column is not
            ' pinned and has ReadOnly permission, four False flags follow, then 100, two Nothing
            ' values, and the "Suppliers" security group.
            Grid_Columns.SupplierName =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    MIRELIA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERNAME,
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Text,
                    "Supplier",
                    Nothing,
                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                    CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                    False,
                    False,
                    False,
                    False,
                    100,
                    Nothing,
                    Nothing,
                    "Suppliers"
                )

            ' Its name is a literal, not a Supplier_List.Fields constant. It is a Button column
            ' with ">>" in the third slot and 29 in the fourth, pinned right, with Enabled
            ' permission. The first flag is True where SupplierName has False.
            Grid_Columns.EditSupplierButton =
                New CloudStreet.WinForms.Controls.Grids.GridColumn(
                    "GRID_EDITSUPPLIERBUTTON",
                    CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
                    ">>",
                    29,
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

            ' Built from the Grid_Columns type filled above. SUPPLIERID is passed here as the
            ' third argument and also names one of the columns. All six flags are False, and the
            ' grid gets the "Suppliers" security group.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(
                    "Grid",
                    GetType(Grid_Columns),
                    MIRELIA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERID,
                    CloudStreet.WinForms.Security.PermissionType.Enabled,
                    False,
                    False,
                    False,
                    False,
                    False,
                    False,
                    "Suppliers"
                )
            ' The strip holds just the one grid tab. The second argument repeats that tab's Name.
            Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {
                    GridTab
                }, "Grid")
            ' Depends on _cfg being stored at the top of the constructor. It runs last, after the
            ' strip holds its tab.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
