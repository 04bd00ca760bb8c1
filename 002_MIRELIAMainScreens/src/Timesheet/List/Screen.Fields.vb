' Builds and holds the controls of the timesheet list screen: header labels, a collapsible filter
' panel with its inputs, and a grid of timesheet rows inside a single tab. The constructor creates
' each control in a fixed order and sets its caption, font, height and permission settings. It
' then assigns the grid's column definitions to the shared properties of the nested Grid_Columns
' structure, and only after that constructs the Grid from that structure's type. The TabStrip is
' built last, and the configuration supplied to the constructor is passed to its key handling.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.LoadHide
Imports CloudStreet.WinForms.Controls.ProgressBars
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.DateTimePickers

Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Utils

Namespace Timesheet.List

    ''' <summary>
    ''' Only HeaderPanelTitleLabel and HeaderPanelSubTitleLabel are mapped to IFields members. Every
    ''' other property is a plain public property that the interface does not cover.
    ''' </summary>
    Public Class Fields
        Implements IFields


#Region "Local Screen Variables"

        ''' <summary>
        ''' The constructor stores this first. The class uses it once, when it passes it to
        ''' Tabs.UseCustomKeyHandlers at the end of construction. ReadOnly keeps it from being
        ''' replaced after that.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Screen Fields - Do Not Modify"

        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button
        Public Property Filter_ValidationLabel As Labels.Label
        ''' <summary>
        ''' The initializer sets this before the constructor body runs. Because the property is
        ''' nullable Integer, callers can clear it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 466
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddTimesheetButton As Buttons.Button


        Public Property ClientIDFilterSelector As NonMaskedTextBox

        ''' <summary>
        ''' Nothing in this class assigns a value here, so it starts as Nothing. It is separate from
        ''' ClientIDFilterSelector, which is only a text box.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Buttons.Button
        Public Property ClientIDFilterSelector_Label As Labels.Label
        Public Property MachineIDFilterComboBox As ComboBoxes.ComboBox

        Public Property MachineIDFilterComboBox_Label As Labels.Label

        Public Property JobNumberFilterTextBox As MaskedNumericTextBox(Of Integer)

        Public Property JobNumberFilterTextBox_Label As Labels.Label

        Public Property EngineerUIDFilterComboBox As ComboBoxes.ComboBox

        Public Property EngineerUIDFilterComboBox_Label As Labels.Label


        Public Property FromDateFilterDatePicker As DatePicker

        Public Property FromDateFilterDatePicker_Label As Labels.Label


        Public Property ToDateFilterDatePicker As DatePicker

        Public Property ToDateFilterDatePicker_Label As Labels.Label
        Public Property Grid As Grids.Grid

#End Region

        ''' <summary>
        ''' The structure holds only Shared column properties and is never instantiated here; the
        ''' Grid is given its type. Because the properties are Shared, each new Fields instance
        ''' overwrites the column objects created by any earlier instance. The bracketed names match
        ''' the TimesheetList.Fields constants used to build each column.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property [ClientID] As GridColumn
            Public Shared Property [EngineerUID] As GridColumn
            Public Shared Property [JobNumber] As GridColumn
            Public Shared Property [MachineID] As GridColumn
            Public Shared Property [TimesheetID] As GridColumn
            Public Shared Property [FullJobNumber] As GridColumn
            Public Shared Property [JobTypeName] As GridColumn
            Public Shared Property [ClientName] As GridColumn
            Public Shared Property [MachineFullName] As GridColumn
            Public Shared Property [EngineerUserDisplayName] As GridColumn
            Public Shared Property [TimesheetDate] As GridColumn
            Public Shared Property [TimeIn] As GridColumn
            Public Shared Property [TimeOut] As GridColumn
            Public Shared Property [WorkHoursText] As GridColumn
            Public Shared Property [TravelHoursText] As GridColumn
            Public Shared Property EditTimesheetButton As GridColumn

        End Structure
        ''' <summary>
        ''' Every control is created inside this constructor, so all the properties above stay
        ''' Nothing until it runs. The Grid_Columns properties are all filled in before the Grid
        ''' that is given their type is created, and Tabs is created last because it wraps GridTab.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration


#Region "Header Panel Fields"

            HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Timesheets"}
            ' No caption is set on the subtitle label here, so it starts empty.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once from the current user's display name and role, so later
            ' changes to the user are not shown. AutoSize is off, so TopRight alignment places the
            ' text inside the label's own bounds instead of letting the label shrink to fit the
            ' text.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

#End Region

#Region "Filter Panel Fields"

            FilterPanelExpandedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' The two labels share a caption and font. The collapsed one is set to vertical
            ' orientation, so it can be read when the panel is narrow.
            FilterPanelCollapsedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the access-key letter in the usual Windows Forms way, so Alt+F
            ' goes with Filter and Alt+L with Clear. All four panel buttons use height 29, the
            ' same as AddTimesheetButton.
            FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' The validation label starts with an empty caption and uses a bold 8-point font, so
            ' it takes no visible space until text is put into it.
            Filter_ValidationLabel = New Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only the three panel labels get a design permission in this region. The four panel
            ' buttons are left with whatever default the control library applies.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region "Grid Tab"

            GridTab = New Tab With {.Name = "Grid", .Caption = "Timesheets"}
            ' The string "Timesheets" is also the security group of AddTimesheetButton, the Grid,
            ' and each column that shows a header. If it is changed in one place and not the
            ' others, the tab, its button and its columns fall under different groups.
            GridTab.ControlPermissions.SecurityGroup = "Timesheets"
            ' Unlike the other buttons in this file, this one is marked IsDataAction. It also has
            ' a Name and is placed under the Timesheets security group.
            AddTimesheetButton = New Buttons.Button() With {.Caption = "&Add Timesheet Entry", .Name = "AddTimesheet", .Height = 29, .IsDataAction = True}
            AddTimesheetButton.ControlPermissions.SecurityGroup = "Timesheets"
            ' Both the client selector and its label are set to ReadOnly, while every other filter
            ' input is Enabled. The ">>" button beside them gets no permission setting here.
            ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Button = New Buttons.Button() With {.Caption = ">>"}
            MachineIDFilterComboBox = New ComboBoxes.ComboBox() With {.Name = "MachineIDFilterComboBox", .IsFilter = True, .Height = 23}
            MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MachineIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Machine:"}
            MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' The limits of -2,000,000,000 and 2,000,000,000 sit just inside the Integer range of
            ' about ±2,147,483,647, so any value allowed through will fit the Integer type
            ' parameter. With the "d0" format, 1234 is shown as "1234", with no grouping and no
            ' decimals.
            JobNumberFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "JobNumberFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
            JobNumberFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            JobNumberFilterTextBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Service Call No:"}
            JobNumberFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            EngineerUIDFilterComboBox = New ComboBoxes.ComboBox() With {.Name = "EngineerUIDFilterComboBox", .IsFilter = True, .Height = 23}
            EngineerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            EngineerUIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Engineer:"}
            EngineerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' This is the only filter marked IsRequired, which is why its label ends in an
            ' asterisk. The From and To pickers share the 1900 to 2050 range. Because "01/01" has
            ' the same day and month, CDate reads the same date whatever the culture's day and
            ' month order.
            FromDateFilterDatePicker = New DatePicker() With {.Name = "FromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FromDateFilterDatePicker_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "From Date: *"}
            FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' Unlike From Date, this picker is not required, so its label has no asterisk.
            ToDateFilterDatePicker = New DatePicker() With {.Name = "ToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ToDateFilterDatePicker_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "To Date:"}
            ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' The six COLUMN_ housekeeping columns are all hidden text columns with no header and
            ' no security group. Their names are string literals, not TimesheetList.Fields
            ' constants.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only housekeeping column that is given a width (21) and pinned to the
            ' left. Like the others, it stays hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The five key columns, ClientID through TimesheetID, are hidden and named from
            ' TimesheetList.Fields constants, so they follow the field names defined there.
            Grid_Columns.[ClientID] = New Controls.Grids.GridColumn(TimesheetList.Fields.CLIENTID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[EngineerUID] = New Controls.Grids.GridColumn(TimesheetList.Fields.ENGINEERUID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[JobNumber] = New Controls.Grids.GridColumn(TimesheetList.Fields.JOBNUMBER, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[MachineID] = New Controls.Grids.GridColumn(TimesheetList.Fields.MACHINEID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[TimesheetID] = New Controls.Grids.GridColumn(TimesheetList.Fields.TIMESHEETID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible data columns are ReadOnly, take their header from the third argument,
            ' and carry the Timesheets security group. The grid itself has no editable data
            ' column.
            Grid_Columns.[FullJobNumber] = New Controls.Grids.GridColumn(TimesheetList.Fields.FULLJOBNUMBER, ColumnType.Text, "Service Call No.", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[JobTypeName] = New Controls.Grids.GridColumn(TimesheetList.Fields.JOBTYPENAME, ColumnType.Text, "Service Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[ClientName] = New Controls.Grids.GridColumn(TimesheetList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[MachineFullName] = New Controls.Grids.GridColumn(TimesheetList.Fields.MACHINEFULLNAME, ColumnType.Text, "Machine", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 254, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[EngineerUserDisplayName] = New Controls.Grids.GridColumn(TimesheetList.Fields.ENGINEERUSERDISPLAYNAME, ColumnType.Text, "Engineer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only the date and time columns get an explicit width (90 for the date, 140 each for
            ' Time In and Time Out) and a pair of format strings. The date column uses "dd MMM
            ' yyyy" in both format positions.
            Grid_Columns.[TimesheetDate] = New Controls.Grids.GridColumn(TimesheetList.Fields.TIMESHEETDATE, ColumnType.Text, "Timesheet Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' In this pair, the first format escapes the colon, as .NET TimeSpan custom formats
            ' require. The second uses a plain colon, as DateTime formats accept. Time Out repeats
            ' the same settings.
            Grid_Columns.[TimeIn] = New Controls.Grids.GridColumn(TimesheetList.Fields.TIMEIN, ColumnType.Text, "Time In", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "HH\:mm", "HH:mm", Nothing)
            Grid_Columns.[TimeOut] = New Controls.Grids.GridColumn(TimesheetList.Fields.TIMEOUT, ColumnType.Text, "Time Out", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "HH\:mm", "HH:mm", Nothing)
            ' The two hours columns are text columns with centered alignment and no format
            ' strings, so their values are shown as they are supplied.
            Grid_Columns.[WorkHoursText] = New Controls.Grids.GridColumn(TimesheetList.Fields.WORKHOURSTEXT, ColumnType.Text, "Work Hours", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.[TravelHoursText] = New Controls.Grids.GridColumn(TimesheetList.Fields.TRAVELHOURSTEXT, ColumnType.Text, "Travel Hours", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only Button-type column and the only visible one with Enabled
            ' permission. Its seventh argument is True where every other column has False. It is
            ' pinned to the right with width 29, and its name is a literal, so no
            ' TimesheetList.Fields value is tied to it.
            Grid_Columns.[EditTimesheetButton] = New Controls.Grids.GridColumn("GRID_EDITTIMESHEETBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Timesheets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid gets the Grid_Columns type and uses TimesheetList.Fields.TIMESHEETID as its
            ' third argument, the same field behind the hidden TimesheetID column. Its security
            ' group is Timesheets.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TimesheetList.Fields.TIMESHEETID, PermissionType.Enabled, False, False, False, False, False, False, "Timesheets", False, Nothing, Nothing, Nothing, False, False)
            ' The strip holds a single tab. The second argument, "Grid", matches GridTab.Name.
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
            ' This runs last, after the strip exists, and uses the configuration stored at the
            ' start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

    End Class


End Namespace
