' Builds every control, label, grid column and the tab strip for the ancillary equipment list
' screen, and exposes them as public properties so that other code can lay them out and wire them
' up. The constructor creates the header and filter-panel labels and buttons first, then the
' filter controls with their permission types and the "Sales" security group. Next it fills the
' Shared properties of Grid_Columns, and only after that builds the Grid from that structure's
' type. Last it builds the tab strip around the single grid tab. Because the column properties are
' Shared, each new Fields instance replaces the columns built by any earlier instance.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Silos
Imports System.Drawing
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace AncillaryEquipment.List
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Stored from the constructor so that the tab strip can be handed it for custom key
        ''' handling as the final construction step.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Form Layout "
        ''' <summary>
        ''' The title and subtitle labels are the two members this class supplies for IFields; the
        ''' subtitle is created with no caption, only a font and colour.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the two labels above, this one is not part of IFields; its caption is built once
        ''' in the constructor, so it keeps whatever user was current when the instance was made.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Starts with an empty caption.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

#End Region

#Region " Form Controls "

        ''' <summary>
        ''' Every instance starts with 472; being nullable, it can also be set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 472

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property AddSalesOrderButton As Button

        Public Property ClientIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Kept separate from ClientIDFilterSelector, which is a text box; the constructor never
        ''' assigns it, so it starts as Nothing.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label

        Public Property MachineRangeIDFilterComboBox As ComboBox
        Public Property MachineRangeIDFilterComboBox_Label As Label

        Public Property MachineIDFilterComboBox As ComboBox
        Public Property MachineIDFilterComboBox_Label As Label

        Public Property FromDateFilterDatePicker As DatePicker
        Public Property FromDateFilterDatePicker_Label As Label

        Public Property ToDateFilterDatePicker As DatePicker
        Public Property ToDateFilterDatePicker_Label As Label

        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label

        Public Property Grid As Grid


#End Region

#Region " Form Controls - Grid "

        ''' <summary>
        ''' Serves only as a holder for Shared GridColumn properties, and its type rather than an
        ''' instance is handed to the Grid constructor. The properties are process-wide, so a second
        ''' Fields instance overwrites every column built by the first.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ names below are bookkeeping and error columns rather than fields of
            ''' SalesOrderLine_AncillaryList, and each is built with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' These four ID columns are built from data field names with only an integer type and
            ''' no caption, unlike the captioned display columns below.
            ''' </summary>
            Public Shared Property ClientID As GridColumn

            Public Shared Property MachineID As GridColumn

            Public Shared Property MachineRangeID As GridColumn

            Public Shared Property SalesOrderLineID As GridColumn

            Public Shared Property PartCode As GridColumn

            Public Shared Property PartName As GridColumn

            Public Shared Property ClientName As GridColumn

            Public Shared Property OrderNo As GridColumn

            Public Shared Property OrderDateTime As GridColumn

            Public Shared Property SupplierUnitPrice As GridColumn

            Public Shared Property CustomerUnitPrice As GridColumn

            Public Shared Property MachineModelName As GridColumn

            Public Shared Property SerialNumber As GridColumn

            Public Shared Property DeliveryOptionName As GridColumn

            ''' <summary>
            ''' This is the one column whose name is a literal, not a data field, and whose type is
            ''' Button.
            ''' </summary>
            Public Shared Property EditSalesOrderLineButton As GridColumn
        End Structure


#End Region

#Region " Tab Stop Initialization "

        ''' <summary>
        ''' Order matters here: GridTab must exist before the TabStrip list is built from it, all
        ''' Grid_Columns properties must be set before the Grid receives that type, and the key
        ''' handlers are attached only once the strip exists.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .Caption = "Ancillary Equipment"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F), .ForeColor = Color.Yellow}
            ' The caption joins the display name and role with " - ", so display name X and role Y
            ' give "X - Y". AutoSize is off and alignment is TopRight, so the text right-aligns
            ' within whatever bounds the label is given.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White}
            ' Same caption and font as the expanded label, but with vertical text orientation.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .TextOrientation = Windows.Forms.Orientation.Vertical}

            FilterPanelCollapseButton = New Button With {.Caption = "<<", _
                                                                 .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", _
                                                                .Height = 29}
            ' The ampersand marks the next letter as the access key under the WinForms convention,
            ' F here and L in "C&lear" below.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", _
                                                                  .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", _
                                                                 .Height = 29}

            ' Created with an empty caption and a bold font flag passed to GetFont.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only these three labels receive a design permission type among the header and panel
            ' controls; the title labels and the four panel buttons get none here.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            With Me
                .GridTab = New Tab With {.Name = "Grid",
                                      .Caption = "Ancillary Equipment"}

                ' "Sales" is the security group shared by this tab, the add button, every
                ' captioned grid column, the edit button column and the Grid itself.
                .GridTab.ControlPermissions.SecurityGroup = "Sales"

                ' It is the only control here with IsDataAction set.
                .AddSalesOrderButton = New Button With {.Caption = "&Add Order", _
                                                              .Name = "AddSalesOrder",
                                                              .Height = 29,
                                                              .IsDataAction = True}
                .AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"

                .ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector",
                                                                   .IsFilter = True,
                                                                   .Height = 23}
                ' The client selector and its label use ReadOnly, while every other filter control
                ' here uses Enabled.
                .ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                .ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White,
                                                                  .Caption = "Client:"}
                .ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

                ' Unlike the other filter controls, the selector's button gets no Name, no
                ' IsFilter flag and no permission setting.
                .ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

                .MachineRangeIDFilterComboBox = New ComboBox With {.Name = "MachineRangeIDFilterComboBox",
                                                                   .IsFilter = True,
                                                                   .Height = 23}
                .MachineRangeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .MachineRangeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
                                                                  .Caption = "Machine Range:"}
                .MachineRangeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                .MachineIDFilterComboBox = New ComboBox With {.Name = "MachineIDFilterComboBox",
                                                                   .IsFilter = True,
                                                                   .Height = 23}
                .MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .MachineIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
                                                                  .Caption = "Machine:"}
                .MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                ' CDate parses by the current culture, but "01/01/1900" has 01 as both day and
                ' month, so it gives the same date in day-first and month-first cultures. The
                ' display format is day first. Nothing here checks that the From date is not after
                ' the To date.
                .FromDateFilterDatePicker = New DatePicker With {.Name = "FromDateFilterDatePicker",
                                                                 .FormatString = "dd/MM/yyyy",
                                                                 .MinValue = CDate("01/01/1900"),
                                                                 .MaxValue = CDate("01/01/2050"),
                                                                   .IsFilter = True,
                                                                   .Height = 23}
                .FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .FromDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White,
                                                                  .Caption = "Order From Date:"}
                .FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                .ToDateFilterDatePicker = New DatePicker With {.Name = "ToDateFilterDatePicker",
                                                               .FormatString = "dd/MM/yyyy",
                                                               .MinValue = CDate("01/01/1900"),
                                                               .MaxValue = CDate("01/01/2050"),
                                                                 .IsFilter = True,
                                                                 .Height = 23}
                .ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .ToDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White,
                                                                  .Caption = "Order To Date:"}
                .ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                .DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox",
                                                  .IsFilter = True,
                                                  .Height = 23}
                .DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White,
                                    .Caption = "Search:"}
                .DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled


            End With

            ' Of the six bookkeeping columns, only COLUMN_ERRORBUTTON sets the fourth argument, to
            ' 21, and is pinned to the left.
            Grid_Columns.COLUMN_ISVALID = _
                New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None)

            Grid_Columns.COLUMN_HASCHANGED = _
                New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None)

            Grid_Columns.COLUMN_ISDELETED = _
                New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None)

            Grid_Columns.COLUMN_ERRORFLAG = _
                New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None)
            Grid_Columns.COLUMN_ERRORBUTTON = _
                New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = _
                New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None)

            ' These columns use the two-argument overload. SalesOrderLineID is also the field that
            ' the Grid constructor takes as its key.
            Grid_Columns.ClientID = _
                New GridColumn(SalesOrderLine_AncillaryList.Fields.CLIENTID, ColumnType.Integer)

            Grid_Columns.MachineID = _
                New GridColumn(SalesOrderLine_AncillaryList.Fields.MACHINEID, ColumnType.Integer)

            Grid_Columns.MachineRangeID = _
                New GridColumn(SalesOrderLine_AncillaryList.Fields.MACHINERANGEID, ColumnType.Integer)

            Grid_Columns.SalesOrderLineID = _
                New GridColumn(SalesOrderLine_AncillaryList.Fields.SALESORDERLINEID, ColumnType.Integer)

            ' Each data column below is ReadOnly with the four booleans False and the "Sales"
            ' group. The eleventh argument is 50 here and 100, 30, 202 or 50 on the other text
            ' columns.
            Grid_Columns.PartCode = _
            New GridColumn(SalesOrderLine_AncillaryList.Fields.PARTCODE, ColumnType.Text,
                           "Part Code", Nothing, PinnedColumnPosition.None,
                           PermissionType.ReadOnly, False, False, False, False,
                           50, Nothing, Nothing, "Sales")

            Grid_Columns.PartName = _
            New GridColumn(SalesOrderLine_AncillaryList.Fields.PARTNAME, ColumnType.Text,
                           "Part Description", Nothing, PinnedColumnPosition.None,
                           PermissionType.ReadOnly, False, False, False, False,
                           100, Nothing, Nothing, "Sales")

            Grid_Columns.ClientName = _
            New GridColumn(SalesOrderLine_AncillaryList.Fields.CLIENTNAME, ColumnType.Text,
                           "Client", Nothing, PinnedColumnPosition.None,
                           PermissionType.ReadOnly, False, False, False, False,
                           100, Nothing, Nothing, "Sales")

            Grid_Columns.OrderNo = _
           New GridColumn(SalesOrderLine_AncillaryList.Fields.ORDERNO, ColumnType.Text,
                          "Order No", Nothing, PinnedColumnPosition.None,
                          PermissionType.ReadOnly, False, False, False, False,
                          30, Nothing, Nothing, "Sales")

            ' Although typed as Text, this column gets the "dd MMM yyyy HH:mm" pattern as both of
            ' its trailing format strings. That pattern is a two-digit day, abbreviated month
            ' name, four-digit year and 24-hour time. The caption is centred, and the fourth
            ' argument is set to 140.
            Grid_Columns.OrderDateTime = _
            New GridColumn(SalesOrderLine_AncillaryList.Fields.ORDERDATETIME, ColumnType.Text,
                           "Order Date", 140, PinnedColumnPosition.None,
                           PermissionType.ReadOnly, False, False, False, False,
                           Nothing, Nothing, Nothing, "Sales", Nothing, Nothing, False, Nothing,
                ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")

            ' The vbCrLf splits the header across two lines. "c2" is the .NET currency format with
            ' two decimals, so a value of 12.5 shows as the current culture's currency symbol with
            ' 12.50. Cells are right-aligned.
            Grid_Columns.SupplierUnitPrice =
             New GridColumn(SalesOrderLine_AncillaryList.Fields.SUPPLIERUNITPRICE, ColumnType.Decimal,
                            "Supplier" & vbCrLf & "Unit Price", 90, PinnedColumnPosition.None,
                            PermissionType.ReadOnly, False, False, False, False,
                            Nothing, Nothing, Nothing, "Sales", Nothing, Nothing, False, Nothing,
                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2")

            ' Set up the same way as the supplier price column, with the same "c2" format, right
            ' alignment and two-line header.
            Grid_Columns.CustomerUnitPrice =
             New GridColumn(SalesOrderLine_AncillaryList.Fields.CUSTOMERUNITPRICE, ColumnType.Decimal,
                            "Customer" & vbCrLf & "Unit Price", 90, PinnedColumnPosition.None,
                            PermissionType.ReadOnly, False, False, False, False,
                            Nothing, Nothing, Nothing, "Sales", Nothing, Nothing, False, Nothing,
                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2")

            ' The 202 in the eleventh position is larger than on any other text column in this
            ' grid.
            Grid_Columns.MachineModelName = _
           New GridColumn(SalesOrderLine_AncillaryList.Fields.MACHINEMODELNAME, ColumnType.Text,
                          "Machine Model", Nothing, PinnedColumnPosition.None,
                          PermissionType.ReadOnly, False, False, False, False,
                          202, Nothing, Nothing, "Sales")

            Grid_Columns.SerialNumber =
                       New GridColumn(SalesOrderLine_AncillaryList.Fields.SERIALNUMBER, ColumnType.Text,
                              "Serial Number", Nothing, PinnedColumnPosition.None,
                              PermissionType.ReadOnly, False, False, False, False,
                              50, Nothing, Nothing, "Sales")

            Grid_Columns.DeliveryOptionName =
                       New GridColumn(SalesOrderLine_AncillaryList.Fields.DELIVERYOPTIONNAME, ColumnType.Text,
                              "Delivery Option", Nothing, PinnedColumnPosition.None,
                              PermissionType.ReadOnly, False, False, False, False,
                              100, Nothing, Nothing, "Sales")

            ' This is the only grid column with PermissionType.Enabled and its first boolean True;
            ' the data columns are ReadOnly with False. It is pinned right, opposite the
            ' left-pinned error button, and the fourth argument is 29.
            Grid_Columns.EditSalesOrderLineButton = _
            New GridColumn("GRID_EDITSALESORDERLINEBUTTON", ColumnType.Button, ">>", _
                         29, PinnedColumnPosition.Right, PermissionType.Enabled, True,
                         False, False, False, Nothing, Nothing, Nothing, "Sales")

            ' Must follow every Grid_Columns assignment above, because the grid receives only the
            ' structure's type and reads whatever the Shared properties hold. SALESORDERLINEID is
            ' passed as the key field, and all six booleans are False.
            Me.Grid = _
                New Grid("Grid",
                         GetType(Grid_Columns),
                         SalesOrderLine_AncillaryList.Fields.SALESORDERLINEID,
                         PermissionType.Enabled, False, False, False, False, False, False, "Sales")

            ' The list holds only GridTab, and the second argument matches the Name given to
            ' GridTab.
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
            ' Called last, once the strip exists, with the configuration stored at the start of
            ' the constructor.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region

    End Class

End Namespace
