' Builds the control model for the service-call list screen. One constructor creates the header
' labels, the filter-panel labels and buttons, eight filter inputs with their captions, the grid's
' column definitions, the grid and a one-tab strip. Each is stored in a public property for other
' code to use. Order matters: _cfg is stored first because the tab strip needs it at the end, and
' every shared Grid_Columns property is filled before the Grid is built from that structure's
' type. Access is set in two ways. Filter controls and labels get a DesignPermissionType, while
' the tab, add button, visible columns, edit column and grid are tied to the "Jobs" security
' group.
Imports CloudStreet.Reporting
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
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Silos

Namespace Job.List
''' <summary>
''' Each instance builds its own controls, but the column definitions in Grid_Columns are Shared.
''' Every new Fields therefore overwrites the same column objects for all instances.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"
    ' Refences to configuration prototype
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every property starts as Nothing and is assigned only in this constructor, so no property is
    ''' usable until it has run to completion. The configuration is stored before anything else
    ''' because the last step hands it to the tab strip's key handling.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' Refences to configuration prototype
        _cfg = configuration
#End Region

#Region " Header "

        ' MANUALLY UPDATE THIS PROPERTY
        AppScreenID = 467

        ' Page Header Title
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(),
            .ForeColor = Color.White,
            .Caption = "Service Calls"
        }

        ' Page Header Sub-Title
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False),
            .ForeColor = Color.Yellow
        }

        ' Page Header User Info Label
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' Filter Expand Filter Label
        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(),
            .ForeColor = Color.White
        }

        ' Filter Collapsed Filter Label
        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' Filter Panel Collapse Button
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}

        ' Filter Panel Expand Button
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

        ' Filter Panel Filter Button
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}

        ' Filter Panel Clear Button
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        ' Validation Label
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Set design permissions on Permanent Controls
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ' The filter title labels and the validation label use Enabled, as do all the filter
        ' controls below except the client filter.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ' Only these three labels get a DesignPermissionType in this section. The collapse,
        ' expand, Filter and Clear buttons are created without one.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " Tabs "

        ' The tab's Name "Grid" is the same string passed as the TabStrip's second argument at the
        ' end of the constructor, so keep the two in step when renaming.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Service Calls"}
        ' The "Jobs" group here is the same group used by the add button, the captioned columns,
        ' the edit column and the grid.
        GridTab.ControlPermissions.SecurityGroup = "Jobs"

#End Region

#Region " Grid "

        ' ======================================================================================
        ' Add Buttons
        ' ======================================================================================

        ' Add Job button section
        AddJobButton = New Button With {.Caption = "&Add Service Call", .Name = "AddJob", .Height = 29, .IsDataAction = True}
        ' This is the only control in the class with IsDataAction set. Like the tab, it is
        ' governed by the "Jobs" group rather than by a DesignPermissionType.
        AddJobButton.ControlPermissions.SecurityGroup = "Jobs"

        ' ======================================================================================
        ' Add Filters for Grid
        ' ======================================================================================

        ' ========================================================================
        ' JobTypeID
        ' ========================================================================
        JobTypeIDFilterComboBox = New ComboBox With {.Name = "JobTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Each combo-box filter follows three steps: create it with its own name, IsFilter and
        ' height 23, give it a DesignPermissionType, then build a white caption label with the
        ' same type. No items are loaded here, so every combo box starts empty.
        JobTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ' Every filter caption in this class is white text ending in a colon, which matches the
        ' white header and filter-panel labels.
        JobTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Service Call Type:"}
        JobTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' ClientID
        ' ========================================================================
        ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
        ' The client filter is the only one built from a text box with a ">>" button instead of a
        ' combo box. It is also the only filter whose control and label use ReadOnly rather than
        ' Enabled.
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ' The ">>" button gets only a caption. Unlike the other filter parts it has no name,
        ' height or permission type set here.
        ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' ========================================================================
        ' MachineID
        ' ========================================================================
        MachineIDFilterComboBox = New ComboBox With {.Name = "MachineIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' The machine filter repeats the service-call type pattern exactly: Enabled on both the
        ' combo box and its label.
        MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        MachineIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Machine:"}
        MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' JobNumber
        ' ========================================================================
        JobNumberFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "JobNumberFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        ' The bounds of plus or minus 2,000,000,000 sit inside the Int32 range of about plus or
        ' minus 2,147,483,647, so every accepted value fits the Of Integer type. With "d0", a
        ' value such as 1234 shows as 1234, with no padding and no group separators.
        JobNumberFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        JobNumberFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Service Call No:"}
        JobNumberFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' JobStatusID
        ' ========================================================================
        JobStatusIDFilterComboBox = New ComboBox With {.Name = "JobStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' The status filter pairs with the hidden JobStatusID column and the visible JobStatusName
        ' column further down.
        JobStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        JobStatusIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Status:"}
        JobStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' MinEngineerUID
        ' ========================================================================
        MinEngineerUIDFilterComboBox = New ComboBox With {.Name = "MinEngineerUIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Like the other combo filters, the engineer filter has a matching hidden ID column,
        ' MinEngineerUID, and a visible name column, MinEngineerUserDisplayName.
        MinEngineerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        MinEngineerUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Engineer:"}
        MinEngineerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' MainRegionID
        ' ========================================================================
        MainRegionIDFilterComboBox = New ComboBox With {.Name = "MainRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' The region filter likewise pairs with the hidden MainRegionID and visible MainRegionName
        ' columns.
        MainRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        MainRegionIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Region:"}
        MainRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' FromDate
        ' ========================================================================
        FromDateFilterDatePicker = New DatePicker With {.Name = "FromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        ' "dd/MM/yyyy" puts the day first, so a date with day 5 and month 3 displays as 05/03
        ' followed by the four-digit year. The MinValue and MaxValue strings are written in the
        ' same day-first order.
        FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        FromDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Service From Date:"}
        FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ========================================================================
        ' ToDate
        ' ========================================================================
        ToDateFilterDatePicker = New DatePicker With {.Name = "ToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        ' The to-date picker repeats the from-date picker's format and bounds exactly. Changing
        ' one without the other would make the pair display or limit dates differently.
        ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ToDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Service To Date:"}
        ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' ======================================================================================
        ' Grid Columns
        ' ======================================================================================

        ' REQUIRED FIELDS - do not remove
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The bookkeeping columns take their names as literal strings rather than Job_List.Fields
        ' members. All of them are text, have no caption and use Hidden with no security group.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORBUTTON is the only bookkeeping column with a number in the fourth slot (21)
        ' and the only one pinned to the left. The other five are unpinned and pass Nothing there.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The name string of each of the six bookkeeping columns matches its Grid_Columns property
        ' name letter for letter.
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' OTHER GRID COLUMNS
        Grid_Columns.ClientID = New GridColumn(Job_List.Fields.ClientID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ID columns are numeric, have no caption and use Hidden with no security group. The
        ' captioned text columns from FullJobNumber down differ: they use ReadOnly and the "Jobs"
        ' group.
        Grid_Columns.JobID = New GridColumn(Job_List.Fields.JobID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' JobNumber stays a hidden integer column. The visible "Service Call No." column is the
        ' text column FullJobNumber.
        Grid_Columns.JobNumber = New GridColumn(Job_List.Fields.JobNumber, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobStatusID = New GridColumn(Job_List.Fields.JobStatusID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobTypeID = New GridColumn(Job_List.Fields.JobTypeID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MachineID = New GridColumn(Job_List.Fields.MachineID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' MainRegionID and MinEngineerUID back the region and engineer filters. Their readable
        ' counterparts are the visible MainRegionName and MinEngineerUserDisplayName columns.
        Grid_Columns.MainRegionID = New GridColumn(Job_List.Fields.MainRegionID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MinEngineerUID = New GridColumn(Job_List.Fields.MinEngineerUID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TrafficLightID has no filter and no visible name column. It is only carried as hidden
        ' integer data.
        Grid_Columns.TrafficLightID = New GridColumn(Job_List.Fields.TrafficLightID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The eleventh argument holds a number for each captioned column except JobDate: 20 here,
        ' 30 for status, type and engineer, 50 for serial number and region, 100 for client and
        ' 202 for machine model.
        Grid_Columns.FullJobNumber = New GridColumn(Job_List.Fields.FullJobNumber, ColumnType.Text, "Service Call No.", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobStatusName = New GridColumn(Job_List.Fields.JobStatusName, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ClientName is the visible side of the client filter. Its ID is the hidden ClientID
        ' column above.
        Grid_Columns.ClientName = New GridColumn(Job_List.Fields.ClientName, ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobTypeName = New GridColumn(Job_List.Fields.JobTypeName, ColumnType.Text, "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MachineModelName = New GridColumn(Job_List.Fields.MachineModelName, ColumnType.Text, "Machine Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 202, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SerialNo = New GridColumn(Job_List.Fields.SerialNo, ColumnType.Text, "Serial No.", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' JobDate breaks the pattern of the other captioned columns. It puts 90 in the fourth slot
        ' and Nothing in the eleventh, centres its content, and passes "dd MMM yyyy" twice near
        ' the end, which gives a two-digit day, an abbreviated month name and a four-digit year
        ' such as 07 Mar followed by the year. Its column type is still Text.
        Grid_Columns.JobDate = New GridColumn(Job_List.Fields.JobDate, ColumnType.Text, "Start Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.MinEngineerUserDisplayName = New GridColumn(Job_List.Fields.MinEngineerUserDisplayName, ColumnType.Text, "Engineer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' MainRegionName is the last data column. The edit column that follows is the only Button
        ' column, the only one pinned right, the only one Enabled, the only one with True in the
        ' seventh slot, and the only one whose name string ("GRID_EDITJOBBUTTON") differs from its
        ' property name.
        Grid_Columns.MainRegionName = New GridColumn(Job_List.Fields.MainRegionName, ColumnType.Text, "Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Buttons to open the dialog
        Grid_Columns.EditJobButton = New GridColumn("GRID_EDITJOBBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid gets the Grid_Columns type rather than the column objects, so all shared column
        ' properties must be assigned first. At any earlier point in the constructor they would
        ' still be Nothing. JOBID names the same member as the JobID used for the JobID column,
        ' because Visual Basic names ignore case. Of the six Booleans after the permission, only
        ' the third is True.
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        Job_List.Fields.JOBID,
                        PermissionType.Enabled,
                        False, False, True, False, False, False,
                        "Jobs",
                        False,
                        Nothing, Nothing, Nothing,
                        False, False)

#End Region

#Region " Assemble TabStrip "

        ' Assemble the tab strip
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")

        ' Set key handler
        Tabs.UseCustomKeyHandlers(_cfg)

#End Region

    End Sub

#Region " Properties "

    ' Header
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Only the title and sub-title properties carry Implements clauses for IFields. The other
    ''' properties are plain public members of this class.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The user-info caption reads the current user once, when the constructor runs. It shows the
    ''' display name and role joined by " - " as they were at that moment.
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
    ''' AppScreenID is nullable, but the constructor sets it unconditionally. It holds a value after
    ''' construction unless other code clears it.
    ''' </summary>
    Public Property AppScreenID As Integer?

    ' TabStrip
    Public Property Tabs As TabStrip
    ''' <summary>
    ''' GridTab, the add button, the filter controls, ClientID and Grid.
    ''' </summary>
    Public Property GridTab As Tab

    ' Grid
    Public Property AddJobButton As Button

    ' JobTypeID
    Public Property JobTypeIDFilterComboBox As ComboBox
    ''' <summary>
    ''' The Label type of every caption property is the CloudStreet Labels control, which is what
    ''' allows Caption and ControlPermissions to be set in the constructor.
    ''' </summary>
    Public Property JobTypeIDFilterComboBox_Label As Label

    ' ClientID
    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' ClientID has no control of its own and is never set in the constructor, so it stays Nothing
    ''' until other code assigns it. It sits with the client filter's text box, "&gt;&gt;" button
    ''' and label.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    ''' <summary>
    ''' The text box and this label are the only filter parts given ReadOnly rather than Enabled.
    ''' </summary>
    Public Property ClientIDFilterSelector_Label As Label

    ' MachineID
    Public Property MachineIDFilterComboBox As ComboBox
    Public Property MachineIDFilterComboBox_Label As Label

    ' JobNumber
    Public Property JobNumberFilterTextBox As MaskedNumericTextBox(Of Integer)
    ''' <summary>
    ''' MaskedNumericTextBox is typed Of Integer, matching the integer JobNumber column.
    ''' </summary>
    Public Property JobNumberFilterTextBox_Label As Label

    ' JobStatusID
    Public Property JobStatusIDFilterComboBox As ComboBox
    ''' <summary>
    ''' Status, engineer and region all use the same combo-box-plus-label shape.
    ''' </summary>
    Public Property JobStatusIDFilterComboBox_Label As Label

    ' MinEngineerUID
    Public Property MinEngineerUIDFilterComboBox As ComboBox
    Public Property MinEngineerUIDFilterComboBox_Label As Label

    ' MainRegionID
    Public Property MainRegionIDFilterComboBox As ComboBox
    Public Property MainRegionIDFilterComboBox_Label As Label

    ' FromDate
    Public Property FromDateFilterDatePicker As DatePicker
    ''' <summary>
    ''' The from-date and to-date pickers differ only in their names and captions.
    ''' </summary>
    Public Property FromDateFilterDatePicker_Label As Label

    ' ToDate
    Public Property ToDateFilterDatePicker As DatePicker
    Public Property ToDateFilterDatePicker_Label As Label

    ''' <summary>
    ''' Grid is the last control assigned before the tab strip. It is built from the Grid_Columns
    ''' type, the JobID key and the "Jobs" group.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region " Grid Columns "

    ' REQUIRED FIELDS - do not remove
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The same six hidden bookkeeping definitions are assigned again on every construction,
        ''' replacing the previous objects.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ' OTHER GRID COLUMNS
        Public Shared Property ClientID As GridColumn
        ''' <summary>
        ''' Being Shared, these definitions belong to the structure and not to a Fields instance.
        ''' Building a second Fields replaces the objects held here for every instance.
        ''' </summary>
        Public Shared Property JobID As GridColumn
        Public Shared Property JobNumber As GridColumn
        Public Shared Property JobStatusID As GridColumn
        Public Shared Property JobTypeID As GridColumn
        Public Shared Property MachineID As GridColumn
        Public Shared Property MainRegionID As GridColumn
        Public Shared Property MinEngineerUID As GridColumn
        ''' <summary>
        ''' TrafficLightID is declared here and assigned in the constructor but is referenced
        ''' nowhere else in the class.
        ''' </summary>
        Public Shared Property TrafficLightID As GridColumn
        ''' <summary>
        ''' FullJobNumber through MainRegionName are the captioned ReadOnly columns. Their order
        ''' here matches the order in which the constructor assigns them, as does the order of the
        ''' hidden ID columns above.
        ''' </summary>
        Public Shared Property FullJobNumber As GridColumn
        Public Shared Property JobStatusName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property JobTypeName As GridColumn
        Public Shared Property MachineModelName As GridColumn
        Public Shared Property SerialNo As GridColumn
        ''' <summary>
        ''' JobDate is the only captioned column with a display format and centred alignment.
        ''' </summary>
        Public Shared Property JobDate As GridColumn
        Public Shared Property MinEngineerUserDisplayName As GridColumn
        ''' <summary>
        ''' MainRegionName closes the data columns. EditJobButton follows as the single button
        ''' column, registered under the name "GRID_EDITJOBBUTTON".
        ''' </summary>
        Public Shared Property MainRegionName As GridColumn

        ' Buttons to open the dialog
        Public Shared Property EditJobButton As GridColumn

    End Structure

#End Region

End Class
End Namespace
