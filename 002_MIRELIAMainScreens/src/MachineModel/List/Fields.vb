' Creates and holds the controls of a list screen for machine models: header labels, filter panel
' labels and buttons, one tab with save and cancel buttons, three filter inputs and an editable
' grid. All of them are built in the constructor and exposed as read-write properties. Only the
' header title and subtitle are declared through IFields. Column definitions are written into the
' shared properties of the nested Grid_Columns structure before the grid is created. The grid then
' receives that structure's type and the MachineModel ID field name, and the last step hands the
' stored configuration to the tab strip.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.SplitContainers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.MaskedTextBoxes
Imports CloudStreet.WinForms.Controls.RadioButtons
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ListBoxes
Imports CloudStreet.WinForms.Controls.TextAreas
Imports MIRELIA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace MachineModel.List

    ''' <summary>
    ''' This class builds every control of the Machine Models list screen once, in its constructor.
    ''' The configuration reaches the controls through Fields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor; within this class it is read only by the tab strip's
        ''' UseCustomKeyHandlers call at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            ' Assigned before anything else in the constructor.
            AppScreenID = 479

            ' Must be assigned before the final Tabs.UseCustomKeyHandlers call, which reads this
            ' field rather than the constructor argument.
            _cfg = configuration

            'Header:

            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Machine Models"
            }

            ' Unlike the title, the subtitle is given no caption here, so it starts empty until
            ' other code sets one.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once, at construction, from the current user's display name and
            ' role joined by " - ". It does not follow a later change of user. AutoSize is off so
            ' the TopRight alignment applies within whatever size the label is given.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight
            }

            'Filters:

            FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' Same caption and font as the expanded label; only the vertical text orientation
            ' differs.
            FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The collapse and expand buttons share the 29-pixel height used by every button built
            ' in this constructor.
            FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}

            FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}

            FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}

            FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

            ' Uses a bold 8-point font, unlike the other labels. Its colour is set from explicit
            ' ARGB values rather than a named colour.
            Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' The filter labels take the same Enabled permission type as the filter controls further
            ' down.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            'Tabs:

            GridTab = New Tab With {.Name = "Grid", .Caption = "Machine Models"}

            ' The string "Machine Models" recurs as the save button's security group and inside
            ' the column and grid constructors. Renaming the group means changing every
            ' occurrence.
            GridTab.ControlPermissions.SecurityGroup = "Machine Models"

            ' Both grid buttons have DefaultTabStop off. Only the save button is also marked as a
            ' data action.
            GridCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            GridSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' The cancel button gets no security group, so only the save button is tied to the
            ' "Machine Models" group.
            GridSaveButton.ControlPermissions.SecurityGroup = "Machine Models"

            'Grid Filters:

            MachineRangeIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "MachineRangeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' IsFilter marks the control as a filter input. Each filter and its label get the Enabled
            ' permission type separately.
            MachineRangeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Each filter label is a separate control with its own Enabled permission type, so
            ' permissions applied to the input do not reach its label.
            MachineRangeIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Machine Range:"}
            MachineRangeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' A NonMaskedTextBox is used here, while the other two filters are a combo box and a
            ' check box; all three share the 23-pixel height and IsFilter flag.
            DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            DBSearchTextFilterTextBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' The check box's name matches its property name, as do the other two filters' names.
            IsActiveFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            IsActiveFilterCheckBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            'Grid:

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These bookkeeping columns all use the same arguments: Text type, Hidden permission,
            ' no caption and no width.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The one bookkeeping column given a width (21) and pinned to the left, while still
            ' Hidden like the rest.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden Integer column whose field name is the same key field later passed to the
            ' Grid constructor; changing one without the other would break that match.
            Grid_Columns.MachineModelID = New GridColumn(Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINEMODELID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column built as a ComboBox. It is also the only column given the
            ' MachineRange ID and name field names, in positions every other column leaves as
            ' Nothing.
            Grid_Columns.MachineRangeID = New GridColumn(Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINERANGEID, ColumnType.ComboBox, "Machine Range", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Machine Models", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Global.MIRELIA.Common.DAL.Silos.MachineRange.Fields.MACHINERANGEID, Global.MIRELIA.Common.DAL.Silos.MachineRange.Fields.MACHINERANGENAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineModelNumber = New GridColumn(Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINEMODELNUMBER, ColumnType.Text, "Model Number", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 100, Nothing, Nothing, "Machine Models", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Check box column, 60 wide and centred. It is the only column with True in the
            ' argument after the ColumnSummaryType and Nothing pair.
            Grid_Columns.IsActive = New GridColumn(Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Machine Models", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Pinned right, 68 wide. This is the only column with True in both flags that follow
            ' its permission type; the delete button sets only the second.
            Grid_Columns.EditMachineModel_MergeButton = New GridColumn("GRID_EDITMACHINEMODEL_MERGEBUTTON", ColumnType.Button, "Merge >>", 68, PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Machine Models", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Also pinned right, 22 wide, after the merge column in declaration order.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Enabled, False, True, False, False, Nothing, Nothing, Nothing, "Machine Models", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid is handed the Grid_Columns type, not the column objects, so the shared
            ' properties above must already be set when this line runs. The third argument names
            ' the MachineModel ID field, the same field as the hidden MachineModelID column.
            Grid = New Grids.Grid("Grid", GetType(Fields.Grid_Columns), Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINEMODELID,
                                  PermissionType.Enabled,
                                  False,
                                  False,
                                  False,
                                  False,
                                  True,
                                  False,
                                  "Machine Models",
                                  True,
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  False,
                                  False)

            'TabStrip:

            Tabs = New TabStrip(New List(Of Tab)(New Tab() {
                                                            GridTab
                                                           }), "Grid")
            ' Runs last so that _cfg and the tab strip built just above both exist. The strip
            ' holds only GridTab, and its second argument "Grid" equals that tab's Name.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Holds only Shared properties, so there is one set of column definitions for the whole
        ''' process. Every new Fields instance overwrites the columns that earlier instances also
        ''' see.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property MachineModelID As GridColumn
            Public Shared Property MachineRangeID As GridColumn
            Public Shared Property MachineModelNumber As GridColumn
            Public Shared Property IsActive As GridColumn

            Public Shared Property EditMachineModel_MergeButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        'Header:
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Title and subtitle are the only properties that implement IFields members; the user info
        ''' label and all later properties are reachable only through this class.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Labels.Label

        'Filters:
        Public Property FilterPanelClearButton As Buttons.Button

        ''' <summary>
        ''' The filter and clear buttons are created with captions and heights only; no handlers are
        ''' attached in this class.
        ''' </summary>
        Public Property FilterPanelFilterButton As Buttons.Button

        Public Property FilterPanelExpandedFilterLabel As Labels.Label

        Public Property FilterPanelCollapsedFilterLabel As Labels.Label

        Public Property FilterPanelCollapseButton As Buttons.Button

        Public Property FilterPanelExpandButton As Buttons.Button

        ''' <summary>
        ''' Marked with the Enabled permission type in the constructor, like the two filter panel
        ''' labels.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label

        'Form Links:
        Public Property AppScreenID As Integer?

        'TabStrip:
        Public Property Tabs As TabStrip

        ''' <summary>
        ''' The members below are specific to this screen.
        ''' </summary>
        Public Property GridTab As Tab

        ''' <summary>
        ''' The only button given a security group and the only one flagged IsDataAction.
        ''' </summary>
        Public Property GridSaveButton As Buttons.Button

        Public Property GridCancelButton As Buttons.Button

        ''' <summary>
        ''' Created without items; nothing in this class fills the machine range list.
        ''' </summary>
        Public Property MachineRangeIDFilterComboBox As ComboBoxes.ComboBox

        Public Property MachineRangeIDFilterComboBox_Label As Labels.Label

        Public Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox

        Public Property DBSearchTextFilterTextBox_Label As Labels.Label

        ''' <summary>
        ''' Has no default checked state set in this class.
        ''' </summary>
        Public Property IsActiveFilterCheckBox As CheckBoxes.CheckBox

        Public Property IsActiveFilterCheckBox_Label As Labels.Label

        ''' <summary>
        ''' Built after all Grid_Columns entries are set, and before the tab strip.
        ''' </summary>
        Public Property Grid As Grids.Grid

    End Class

End Namespace
