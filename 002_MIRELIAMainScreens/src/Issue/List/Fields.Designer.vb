Namespace Issue.List

Class Fields : Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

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
    Public Property AppScreenID As Integer? = 468

    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

    Public Property AddIssueButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property ClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property MachineIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property MachineIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property JobIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property JobIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IssueNumberFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property IssueNumberFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterIssueStatusIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FilterIssueStatusIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ActionPriorityIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ActionPriorityIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property RegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property RegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid


    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
           .ForeColor = System.Drawing.Color.White,
           .Caption = "Issues"
       }
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }
        Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
           .AutoSize = False,
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
           .ForeColor = System.Drawing.Color.White,
           .TextAlignment = System.Drawing.ContentAlignment.TopRight
       }
        Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Filters",
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
           .ForeColor = System.Drawing.Color.White
       }
        Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Filters",
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
           .ForeColor = System.Drawing.Color.White,
           .TextOrientation = System.Windows.Forms.Orientation.Vertical
       }
        Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "<<",
            .Height = 29
        }
        Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = ">>",
            .Height = 29
        }
        Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Caption = "&Filter",
           .Height = 29
       }
        Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Caption = "C&lear",
           .Height = 29
       }

        Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
            .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
        }

        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled


        Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {
            .Name = "Grid",
            .Caption = "Issues"
        }
        GridTab.ControlPermissions.SecurityGroup = "Issues"

        Me.AddIssueButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "&Add Issue",
            .Name = "AddIssue",
            .Height = 29,
            .IsDataAction = True
        }

        AddIssueButton.ControlPermissions.SecurityGroup = "Issues"


        Me.ClientIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ClientIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }

        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Client:"
        }
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = ">>"
        }
        Me.MachineIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "MachineIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        MachineIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.MachineIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Machine:"
        }
        MachineIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.JobIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "JobIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        JobIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.JobIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Service Call No:"
        }
        JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.IssueNumberFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "IssueNumberFilterTextBox",
            .FormatString = "d0",
            .MinValue = -2000000000D,
            .MaxValue = 2000000000D,
            .IsFilter = True,
            .Height = 23
        }

        IssueNumberFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.IssueNumberFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Issue No.:"
        }
        IssueNumberFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.FilterIssueStatusIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "FilterIssueStatusIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        FilterIssueStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.FilterIssueStatusIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Issue Status:"
        }
        FilterIssueStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.ActionPriorityIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ActionPriorityIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        ActionPriorityIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.ActionPriorityIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Priority:"
        }
        ActionPriorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.RegionIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "RegionIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        RegionIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Me.RegionIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Region:"
        }
        RegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ActionPriorityID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ACTIONPRIORITYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterIssueStatusID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.FILTERISSUESTATUSID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasJob = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.HASJOB, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasNoJob = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.HASNOJOB, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IssueID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ISSUEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.JOBID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MachineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.MACHINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RegionID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.REGIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IssueNumber = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ISSUENUMBER, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Issue" & vbCrLf & "No.", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.IssueStatusName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ISSUESTATUSNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ActionPriorityName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ACTIONPRIORITYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Priority", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.CLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MachineModelName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.MACHINEMODELNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Machine Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 202, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SerialNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.SERIALNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Serial No.", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortIssueTitle = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.SHORTISSUETITLE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Issue", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 80, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DueDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.DUEDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Due Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.AddedDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ADDEDDATETIME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Date Added", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
        Grid_Columns.RegionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.REGIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FullJobNumber = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.FULLJOBNUMBER, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Service Call", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.JobDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.JOBDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Scheduled Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.EngineerUserDisplayName = New CloudStreet.WinForms.Controls.Grids.GridColumn(MIRELIA.Common.DAL.Silos.Issue_List.Fields.ENGINEERUSERDISPLAYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Engineer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.EditIssueButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITISSUEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Issues", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GridDropdownButton", CloudStreet.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
            New System.Collections.Generic.List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_ADDSERVICEBUTTON", "Add Service", Nothing, "GridDropdownButton", "Jobs", False, True, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Default, Nothing, Grid_Columns.HasNoJob),
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITJOBBUTTON", "Edit Service", Nothing, "GridDropdownButton", "Jobs", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Default, Nothing, Grid_Columns.HasJob)
            }, Nothing, Nothing, Nothing)

        Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), MIRELIA.Common.DAL.Silos.Issue_List.Fields.ISSUEID, CloudStreet.WinForms.Security.PermissionType.Enabled, False, False, True, False, False, False, "Issues",
            False, Nothing, Nothing, Nothing, False, False)
        Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub


    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ActionPriorityID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property FilterIssueStatusID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasJob As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasNoJob As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IssueID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MachineID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IssueNumber As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IssueStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ActionPriorityName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MachineModelName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SerialNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ShortIssueTitle As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DueDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property FullJobNumber As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property EngineerUserDisplayName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditIssueButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property GridDropdownButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure
End Class


End Namespace
