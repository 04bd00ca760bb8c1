' Creates, in one constructor pass, every label, button, input box, tab and action grid column
' shown on the issue details screen, and fixes their captions, sizes, display formats and
' permission settings. Each input control is paired with a caption label, and most controls are
' tied to the "Issues" security group, with a per-control design permission type deciding whether
' a field is editable, read-only or hidden. The action grid's columns are kept in shared
' properties of a nested structure, and the grid itself is given only that structure's type, so
' the constructor fills every column before it creates the grid. The tab strip is built last
' around the single main tab and handed the configuration object kept from the constructor. Other
' code reaches the finished controls through the public properties, two of which also satisfy the
' IFields interface.
Option Explicit On

Imports MIRELIA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace Issue.Details
    ''' <summary>
    ''' Builds every control and grid column for the issue details screen. All security groups, permission types, formats and captions for the screen are set
    ''' here.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The header title and subtitle labels are the only members here that implement IFields;
        ''' the constructor gives the title a caption but leaves the subtitle's caption unset.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Not part of IFields; its caption is worked out once, in the constructor, from the user
        ''' current at that moment.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

        ''' <summary>
        ''' The screen's number, fixed here.
        ''' </summary>
        Public Property AppScreenID As Integer? = 1028

        ''' <summary>
        ''' Holds a strip built from a list that contains only MainTab, so the screen has a single
        ''' tab.
        ''' </summary>
        Public Property Tabs As Layout.Tabs.TabStrip
        Public Property MainTab As Layout.Tabs.Tab
        ''' <summary>
        ''' Every button below except Cancel is marked as a data action and given a security group.
        ''' </summary>
        Public Property MainSaveButton As Controls.Buttons.Button
        Public Property MainCancelButton As Controls.Buttons.Button
        Public Property DeleteButton As Controls.Buttons.Button
        Public Property AddIssueButton As Controls.Buttons.Button
        Public Property CloseIssueButton As Controls.Buttons.Button
        Public Property Main_AddIssueActionButton As Controls.Buttons.Button

        ''' <summary>
        ''' The constructor assigns none of these values, so each stays Nothing until code outside
        ''' this class sets it.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' IsComplete and IsNotComplete are separate nullable flags; nothing in this class keeps
        ''' them opposite to each other, and both start as Nothing.
        ''' </summary>
        Public Property IsComplete As Boolean? = Nothing
        Public Property IsNotComplete As Boolean? = Nothing
        Public Property IssueFullTitle As String = Nothing
        Public Property IssueID As Integer? = Nothing
        Public Property MachineID As Integer? = Nothing
        Public Property TrafficLightID As Integer? = Nothing

        ''' <summary>
        ''' Each input control has a matching "_Label" property that carries its caption and its own
        ''' security group setting.
        ''' </summary>
        Public Property ActionPriorityIDComboBox_Label As Controls.Labels.Label
        Public Property ActionPriorityIDComboBox As Controls.ComboBoxes.ComboBox
        Public Property AddedByUserDisplayNameTextBox_Label As Controls.Labels.Label
        Public Property AddedByUserDisplayNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property AddedDateTimeTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Typed on Date? rather than Date, so the box can hold no value at all, as it must before
        ''' an issue is completed or added.
        ''' </summary>
        Public Property AddedDateTimeTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property ClientNameTextBox_Label As Controls.Labels.Label
        Public Property ClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property CompletedByUserDisplayNameTextBox_Label As Controls.Labels.Label
        Public Property CompletedByUserDisplayNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property CompletedDateTextBox_Label As Controls.Labels.Label
        Public Property CompletedDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property DueDateDatePicker_Label As Controls.Labels.Label
        Public Property DueDateDatePicker As Controls.DateTimePickers.DatePicker
        Public Property IssueDetailsTextBox_Label As Controls.Labels.Label
        Public Property IssueDetailsTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property IssueNumberTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Unlike the date boxes, this one is typed on a non-nullable Integer.
        ''' </summary>
        Public Property IssueNumberTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property IssueStatusNameTextBox_Label As Controls.Labels.Label
        Public Property IssueStatusNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property IssueTitleTextBox_Label As Controls.Labels.Label
        Public Property IssueTitleTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property MachineFullNameTextBox_Label As Controls.Labels.Label
        Public Property MachineFullNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Built near the end of the constructor, after all of its columns have been assigned.
        ''' </summary>
        Public Property IssueActionGrid As Controls.Grids.Grid
        Public Property IssueActionGrid_Label As Controls.Labels.Label

        ''' <summary>
        ''' Because every column is a Shared property, one set of columns serves all instances of
        ''' Fields; building a second Fields replaces the columns seen through the first.
        ''' </summary>
        Friend Structure IssueActionGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ entries are bookkeeping columns named by fixed strings rather than
            ''' by data fields, and all of them are hidden.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            ''' <summary>
            ''' ActionID and IssueID take their names from the IssueAction_List field constants, so
            ''' they stay in step with that list's field names, and both are hidden integer columns.
            ''' </summary>
            Public Shared Property ActionID As Controls.Grids.GridColumn
            Public Shared Property IssueID As Controls.Grids.GridColumn
            Public Shared Property AddedDateTime As Controls.Grids.GridColumn
            Public Shared Property AddedByUserDisplayName As Controls.Grids.GridColumn
            Public Shared Property IssueStatusName As Controls.Grids.GridColumn
            Public Shared Property ShortActionDetails As Controls.Grids.GridColumn
            Public Shared Property EditIssueActionButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Builds the parts in a fixed order: header labels, tab, buttons, field controls with
        ''' their labels, grid columns, grid, then tab strip. It reads WFSV.CurrentUser's members
        ''' directly, so a current user must be set before a Fields is constructed.
        ''' </summary>
        Sub New(configuration As Configuration)

            ' Stored first so that it is ready when the tab strip uses it in the constructor's
            ' last step.
            _cfg = configuration

            ' Title label: white text on the header at 14 points, with a fixed caption; the
            ' subtitle below uses yellow 12-point text.
            HeaderPanelTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Issue Details"}

            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow}

            ' The caption joins display name and role with " - ", so a user X with role Y shows "X
            ' - Y". String.Concat treats a Nothing part as empty. With AutoSize off, the label
            ' keeps the size the layout gives it and the text sits in the top right corner.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
                .Caption = String.Concat(WFSV.CurrentUser.DisplayName, " - ", WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight}

            ' The name "Main" is the same string passed with the tab list when the tab strip is
            ' built at the end.
            MainTab = New Layout.Tabs.Tab With {
                .Name = "Main",
                .Caption = "Main Details"}
            ' The tab's permissions come from the "Issues" group, like almost every field on it.
            MainTab.ControlPermissions.SecurityGroup = "Issues"

            ' Cancel is the only button with no security group and no data-action flag. It shares
            ' height 29 and DefaultTabStop False with Save.
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False}

            ' Save is the only button given no Name; it shares the "Issues" group with Delete, Add
            ' Issue and Close Issue.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Issues"

            ' Delete, Add Issue and Close Issue all use height 29, the data-action flag and the
            ' "Issues" group, so they follow the same permission rules as Save.
            DeleteButton = New Button() With {
                .Caption = "Delete Issue",
                .Name = "Delete",
                .Height = 29, .IsDataAction = True}
            DeleteButton.ControlPermissions.SecurityGroup = "Issues"

            AddIssueButton = New Button() With {
                .Caption = "&Add Issue",
                .Name = "AddIssue",
                .Height = 29, .IsDataAction = True}
            AddIssueButton.ControlPermissions.SecurityGroup = "Issues"

            CloseIssueButton = New Button() With {
                .Caption = "Close Issue",
                .Name = "CloseIssue",
                .Height = 29,
                .IsDataAction = True}
            CloseIssueButton.ControlPermissions.SecurityGroup = "Issues"

            ' Height 23 matches the field controls rather than the 29 used by the main buttons.
            Main_AddIssueActionButton = New Button() With {
                .Caption = "Add Acti&on",
                .Name = "AddIssueAction",
                .Height = 23, .IsDataAction = True}
            Main_AddIssueActionButton.ControlPermissions.SecurityGroup = "Sales"

            ' ActionPriorityIDComboBox and IssueTitleTextBox are the only controls marked
            ' IsRequired, and their labels alone carry the trailing "*"; keep the flag and the
            ' caption marker in step when changing either.
            ActionPriorityIDComboBox = New ComboBox() With {
                .Name = "ActionPriorityIDComboBox",
                .IsRequired = True,
                .Height = 23}
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Issues"
            ' Enabled lets users with "Issues" rights change the priority.
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ActionPriorityIDComboBox_Label = New Label With {
                .Caption = "Priority: *"} 'Needed for resizing.
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Only priority, due date, issue details and issue title get PermissionType.Enabled. The
            ' other fields, starting with this one, get ReadOnly.
            AddedByUserDisplayNameTextBox = New NonMaskedTextBox() With {
                .Name = "AddedByUserDisplayNameTextBox",
                .Height = 23}
            AddedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Issues"
            ' ReadOnly shows the value without letting it be edited; the same setting recurs on
            ' every display-only field below.
            AddedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AddedByUserDisplayNameTextBox_Label = New Label With {
                .Caption = "Added By:"} 'Needed for resizing.
            AddedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Issues"
            ' The pattern gives the short day name, a two-digit day, the short month name and a
            ' four-digit year; the completed date below uses the same pattern without the day
            ' name.
            AddedDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?)() With {
                .Name = "AddedDateTimeTextBox",
                .FormatString = "ddd dd MMM yyyy",
                .Height = 23}
            AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "Issues"
            AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AddedDateTimeTextBox_Label = New Label With {
                .Caption = "Date:"} 'Needed for resizing.
            AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Client name is display-only text with the standard height of 23.
            ClientNameTextBox = New NonMaskedTextBox() With {
                .Name = "ClientNameTextBox",
                .Height = 23}
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Issues"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientNameTextBox_Label = New Label With {
                .Caption = "Client:"} 'Needed for resizing.
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' CompletedBy and CompletedDate form a pair like AddedBy and AddedDateTime, and both
            ' are ReadOnly.
            CompletedByUserDisplayNameTextBox = New NonMaskedTextBox() With {
                .Name = "CompletedByUserDisplayNameTextBox",
                .Height = 23}
            CompletedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Issues"
            CompletedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompletedByUserDisplayNameTextBox_Label = New Label With {
                .Caption = "Completed By:"} 'Needed for resizing.
            CompletedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Issues"
            ' Nullable like AddedDateTimeTextBox, so an issue that is not yet complete can show an
            ' empty date.
            CompletedDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {
                .Name = "CompletedDateTextBox",
                .FormatString = "dd MMM yyyy",
                .Height = 23}
            CompletedDateTextBox.ControlPermissions.SecurityGroup = "Issues"
            CompletedDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompletedDateTextBox_Label = New Label With {
                .Caption = "Date:"} 'Needed for resizing.
            CompletedDateTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Both range strings have equal day and month parts, so CDate reads them the same
            ' under day-first or month-first culture settings. Picked dates are bounded to the
            ' years 1900 to 2050. The display format is day first, then month, then four-digit
            ' year.
            DueDateDatePicker = New DatePicker() With {
                .Name = "DueDateDatePicker",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .FormatString = "dd/MM/yyyy",
                .Height = 23}
            DueDateDatePicker.ControlPermissions.SecurityGroup = "Issues"
            ' One of the four editable fields; with "Issues" rights the user can set the due date.
            DueDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            DueDateDatePicker_Label = New Label With {
                .Caption = "Due Date:"} 'Needed for resizing.
            DueDateDatePicker_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Multi-line and limited to 2500 characters, five times the title's 500, but built
            ' with the same height of 23 as single-line boxes.
            IssueDetailsTextBox = New NonMaskedTextBox() With {
                .Name = "IssueDetailsTextBox",
                .MaxLength = 2500,
                .IsMultiLine = True,
                .Height = 23}
            IssueDetailsTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueDetailsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IssueDetailsTextBox_Label = New Label With {
                .Caption = "Issue Details:"} 'Needed for resizing.
            IssueDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Read as a .NET standard numeric format, "d0" shows the whole number with no padding
            ' and no group separators, so 1234 shows as "1234".
            IssueNumberTextBox = New MaskedNumericTextBox(Of Integer)() With {
                .Name = "IssueNumberTextBox",
                .FormatString = "d0",
                .Height = 23}
            IssueNumberTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IssueNumberTextBox_Label = New Label With {
                .Caption = "Issue No:"} 'Needed for resizing.
            IssueNumberTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Status text is display-only here.
            IssueStatusNameTextBox = New NonMaskedTextBox() With {
                .Name = "IssueStatusNameTextBox",
                .Height = 23}
            IssueStatusNameTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IssueStatusNameTextBox_Label = New Label With {
                .Caption = "Status:"} 'Needed for resizing.
            IssueStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Required and limited to 500 characters; with the priority box it is one of the two
            ' fields marked with "*".
            IssueTitleTextBox = New NonMaskedTextBox() With {
                .Name = "IssueTitleTextBox",
                .IsRequired = True,
                .MaxLength = 500,
                .Height = 23}
            IssueTitleTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueTitleTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IssueTitleTextBox_Label = New Label With {
                .Caption = "Issue Title: *"} 'Needed for resizing.
            IssueTitleTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' Machine name is display-only, like the client name.
            MachineFullNameTextBox = New NonMaskedTextBox() With {
                .Name = "MachineFullNameTextBox",
                .Height = 23}
            MachineFullNameTextBox.ControlPermissions.SecurityGroup = "Issues"
            MachineFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MachineFullNameTextBox_Label = New Label With {
                .Caption = "Machine:"} 'Needed for resizing.
            MachineFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

            ' The GridColumn arguments are positional: name, column type, caption, width, pin
            ' position and permission type come first, then four flags; a security group sits in
            ' the fourteenth place and text alignment further on. Keep the order exactly when
            ' adding a column.
            IssueActionGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                   Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                   Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like COLUMN_ISVALID: hidden text column with no caption, no width and no security
            ' group.
            IssueActionGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing,
                                                                                      Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                      Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                      Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            IssueActionGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                     Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORFLAG, COLUMN_ERRORBUTTON and COLUMN_ERRORTEXT are hidden columns kept
            ' together for each row's error details.
            IssueActionGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                     Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column with a width (21) and a pin position (Left); it is still
            ' created Hidden.
            IssueActionGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21,
                                                                                       Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden,
                                                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                       Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden text column with the same settings as the other bookkeeping columns.
            IssueActionGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                     Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ACTIONID is also the field passed to the grid constructor below, so this hidden
            ' column and the grid share that field name.
            IssueActionGrid_Columns.ActionID = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.ACTIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing,
                                                                             Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                             Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden integer column for the parent issue's ID; it has no caption.
            IssueActionGrid_Columns.IssueID = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.ISSUEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing,
                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                            Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                            Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Typed as Text but given two identical format strings that use a 24-hour clock, so a
            ' time after noon keeps its hour, for example 14:05 rather than 2:05. It is centred at
            ' a fixed width of 140, unlike the other visible columns, which pass no width.
            IssueActionGrid_Columns.AddedDateTime = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.ADDEDDATETIME, Controls.Grids.ColumnType.Text, "Action Date", 140,
                                                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                  False, False, False, False, Nothing, Nothing, Nothing, "Issues",
                                                                                  Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                  Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing,
                                                                                  "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' Action By, Status and Action are ReadOnly text columns in the "Issues" group; their
            ' eleventh argument is 30, 30 and 80 respectively, the only difference among them
            ' apart from name and caption.
            IssueActionGrid_Columns.AddedByUserDisplayName = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.ADDEDBYUSERDISPLAYNAME, Controls.Grids.ColumnType.Text, "Action By", Nothing,
                                                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                           False, False, False, False, 30, Nothing, Nothing, "Issues",
                                                                                           Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The status column is ReadOnly, so its text can be viewed but not edited in the grid.
            IssueActionGrid_Columns.IssueStatusName = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.ISSUESTATUSNAME, Controls.Grids.ColumnType.Text, "Status", Nothing,
                                                                                    Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                    False, False, False, False, 30, Nothing, Nothing, "Issues",
                                                                                    Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                    Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Action is the last data column, with the largest eleventh argument of the three
            ' (80).
            IssueActionGrid_Columns.ShortActionDetails = New Controls.Grids.GridColumn(Common.DAL.Silos.IssueAction_List.Fields.SHORTACTIONDETAILS, Controls.Grids.ColumnType.Text, "Action", Nothing,
                                                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                                                       False, False, False, False, 80, Nothing, Nothing, "Issues",
                                                                                       Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid's edit button takes its permissions from the Sales group, like the Add
            ' Action button above. All other visible columns use Issues. It is the only column
            ' typed as a button and the only one given PermissionType.Enabled. It is pinned right at
            ' width 29, so it stays in view when the grid scrolls sideways.
            IssueActionGrid_Columns.EditIssueActionButton = New Controls.Grids.GridColumn("ISSUEACTIONGRID_EDITISSUEACTIONBUTTON", Controls.Grids.ColumnType.Button, ">>", 29,
                                                                                          Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled,
                                                                                          True, False, False, False, Nothing, Nothing, Nothing, "Sales",
                                                                                          Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                          Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid gets its columns by type and the ACTIONID field as its third argument. Its
            ' own permission is Enabled under "Issues", while its edit button column follows
            ' "Sales", so users may differ in which of the two they can use.
            IssueActionGrid = New Controls.Grids.Grid("IssueActionGrid",
                                                      GetType(IssueActionGrid_Columns),
                                                      Common.DAL.Silos.IssueAction_List.Fields.ACTIONID,
                                                      PermissionType.Enabled,
                                                      False, False, False, False, False, False,
                                                      "Issues",
                                                      False, Nothing, Nothing, Nothing, False, False)

            ' Unlike the field labels, this caption label gets no security group.
            IssueActionGrid_Label = New Controls.Labels.Label With {
                .Caption = "Actions:"}

            ' The "Main" argument matches MainTab.Name; a tab added to this list needs its own
            ' Name as well.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' Uses _cfg, which is why the field is assigned at the very start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Set once in the constructor and read only when the tab strip's key handlers are set up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
    End Class
End Namespace
