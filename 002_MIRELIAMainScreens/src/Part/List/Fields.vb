' Builds the full set of controls for a parts list screen. That set is a header, a collapsible
' filter panel, filters for part type, client, machine range, search text and active status, an
' add-part action, and a one-tab grid. All of the work happens in the constructor, and the
' properties are only slots that it fills. The column definitions are stored in shared properties
' of a nested structure, and the grid is handed that structure's type, so the columns must be
' assigned before the grid is built. The tab strip comes last because it wraps the grid tab and
' takes the stored configuration.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports MIRELIA.Common.DAL.Silos.Part_List
Imports CloudStreet.WinForms.Base
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Security

Namespace Part.List

    ''' <summary>
    ''' Only the two header title properties carry Implements clauses. Every other property here is
    ''' a plain public property that the constructor assigns once.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Init"

        ''' <summary>
        ''' Held from the constructor argument without any check. In this class it is read only by
        ''' the final UseCustomKeyHandlers call, which runs after the tab strip exists.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Builds every control in one pass. Checked member by member, every property is assigned
        ''' here except ClientID, which stays Nothing. A null configuration is stored as is and only
        ''' reaches the tab strip at the end.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' Assigned before anything else. No other code in this class reads it.
            AppScreenID = 1026
            _cfg = configuration

            '- Header
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Parts"
            }

            ' Gets a font and colour but no caption, so it starts blank until something outside
            ' the constructor sets it.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption joins the current user's display name and role only once, at
            ' construction. A later change of user is not reflected unless the caption is rebuilt.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed labels both read "Filters" and differ only in text
            ' orientation. Keep the two captions in step when renaming.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' The vertical orientation is the only setting that sets this label apart from the
            ' expanded one.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' "<<" collapses the panel and ">>" expands it. All four filter-panel buttons use a
            ' height of 29, the same as the Add Part button and the width of the edit column.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }

            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Bold 8-point text in a fixed ARGB colour. Like the two filter headings, it gets an
            ' Enabled design permission.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' Only these three filter-panel labels get a design permission. The panel's four
            ' buttons and the header labels get none.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Tabs
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Parts"
            }

            ' The same "Parts" string is set on the Add Part button, passed to each visible grid
            ' column and passed to the grid constructor. Keep every copy in step when changing it.
            GridTab.ControlPermissions.SecurityGroup = "Parts"

            '- Grid Actions
            AddPartButton = New Button With {
                .Caption = "&Add Part",
                .Name = "AddPart",
                .Height = 29,
                .IsDataAction = True
            }
            ' This is the only control in the class marked IsDataAction.
            AddPartButton.ControlPermissions.SecurityGroup = "Parts"

            '- Filters
            OrderTypeIDFilterComboBox = New ComboBox With {
                .Name = "OrderTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            OrderTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' The caption says "Part Type" while the control and the grid column are keyed by
            ' order type ID.
            OrderTypeIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Part Type:"
            }
            OrderTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ClientIDFilterSelector = New NonMaskedTextBox With {
                .Name = "ClientIDFilterSelector",
                .IsFilter = True,
                .Height = 23
            }
            ' The client selector and its label are the only filter controls set to ReadOnly; every
            ' other filter and filter label uses Enabled. The selector button gets no permission
            ' setting at all.
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Matches its selector in getting ReadOnly.
            ClientIDFilterSelector_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Client:"
            }
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Unlike the filter controls around it, this button has no Name, IsFilter flag or
            ' height. The ClientID property declared next to the selector is never set here.
            ClientIDFilterSelector_Button = New Button With {
                .Caption = ">>"
            }

            ' Closes with a brace on a deeper indent than its siblings. The settings still follow
            ' the same filter pattern.
            MachineRangeIDFilterComboBox = New ComboBox With {
                .Name = "MachineRangeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
            ' Enabled, like the part-type combo box, rather than ReadOnly like the client
            ' selector.
            MachineRangeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            MachineRangeIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Machine Range:"
            }
            MachineRangeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Same text box type as the client selector, but Enabled and without a companion
            ' button.
            DBSearchTextFilterTextBox = New NonMaskedTextBox With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
                }
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            DBSearchTextFilterTextBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Search:"
            }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ' Pairs with the IsActive grid column, the only CheckBox column defined below.
            IsActiveFilterCheckBox = New CheckBox With {
                    .Name = "IsActiveFilterCheckBox",
                    .IsFilter = True,
                    .Height = 23
                }
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            IsActiveFilterCheckBox_Label = New Label With {
                    .ForeColor = Color.White,
                    .Caption = "Active Only?:"
                }
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            '- Standard Main Grid
            '-- Standard hidden staff columns for processing above the grid
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '-- Machine columns
            Grid_Columns.ClientID = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MachineRangeID = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.MACHINERANGEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderTypeID = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.ORDERTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same PARTID constant is also the grid constructor's third argument. Keep the
            ' hidden column and that argument on one constant.
            Grid_Columns.PartID = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.PARTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned left and ReadOnly, captioned "Part Description". The visible text columns
            ' pass a number in the eleventh argument (100 here, then 50, 30, 103, 103), where the
            ' hidden columns pass Nothing. Leave those values as they are unless the grid's
            ' handling of them is known.
            Grid_Columns.PartName = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.PARTNAME, ColumnType.Text, "Part Description", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                   False, False, False, False, 100, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A literal-named Separator column, 5 wide and pinned left like PartName. Along with
            ' the error button column, these are the only left-pinned columns.
            Grid_Columns.PostSeparator29091 = New GridColumn("PostSeparator29091", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column and the three after it are unpinned, ReadOnly Text columns captioned for
            ' display.
            Grid_Columns.PartCode = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.PARTCODE, ColumnType.Text, "Part Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 50, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderTypeName = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.ORDERTYPENAME, ColumnType.Text, "Part Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                        False, False, False, False, 30, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortPartDetails = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.SHORTPARTDETAILS, ColumnType.Text, "Part Details", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                           False, False, False, False, 103, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortPartRemarks = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.SHORTPARTREMARKS, ColumnType.Text, "Remarks", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                           False, False, False, False, 103, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column aligned MiddleCenter. It sets a width of 60 in the fourth argument
            ' rather than a value in the eleventh.
            Grid_Columns.IsActive = New GridColumn(MIRELIA.Common.DAL.Silos.Part_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, Nothing, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name is a literal, not a data field, so no stored value sits behind this column.
            ' It is pinned right, needs Enabled, and is 29 wide to match the height of the action
            ' buttons.
            Grid_Columns.EditPartButton = New GridColumn("GRID_EDITPARTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                         True, False, False, False, Nothing, Nothing, Nothing, "Parts", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built only after every Grid_Columns property is assigned, since the grid gets the
            ' structure's type rather than a column list. Because those properties are Shared,
            ' building a second Fields instance replaces the columns seen through the first
            ' instance's grid type as well.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid",
                             GetType(Grid_Columns),
                             MIRELIA.Common.DAL.Silos.Part_List.Fields.PARTID,
                             PermissionType.Enabled,
                             False, False, False,
                             False, True, False,
                             "Parts", False, Nothing,
                             Nothing, Nothing,
                             False, False)

            '- TabStrip
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' Must run after the tab strip exists. It is the only place the stored configuration
            ' is used.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

        '- Header
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Implements the interface member, like the title label above. No property below it does.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' From here on, no property carries an Implements clause.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        '- Filters Bar
        Public Property FilterPanelClearButton As Button
        ''' <summary>
        ''' All four filter-panel buttons and three labels are assigned in the constructor and never
        ''' reassigned in this class.
        ''' </summary>
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        '- First the main stuff
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Holds a single tab. Adding a tab means extending the list passed in the constructor.
        ''' </summary>
        Public Property Tabs As TabStrip

        '- Tabs
        Public Property GridTab As Tab

        '- Grid actions
        Public Property AddPartButton As Button

        '- Filters
        Public Property OrderTypeIDFilterComboBox As ComboBox
        ''' <summary>
        ''' From the Add Part button down to the grid, members are specific to this screen.
        ''' </summary>
        Public Property OrderTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Set to ReadOnly in the constructor, unlike the other filter inputs.
        ''' </summary>
        Public Property ClientIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Has no control behind it and is not assigned anywhere in this class, so it stays Nothing
        ''' unless set from outside.
        ''' </summary>
        Public Property ClientID As Integer?
        ''' <summary>
        ''' Created with only a caption. It has no name and no permission setting.
        ''' </summary>
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label
        ''' <summary>
        ''' Built with the same settings as the part-type combo box.
        ''' </summary>
        Public Property MachineRangeIDFilterComboBox As ComboBox
        Public Property MachineRangeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Free-text filter. It is the only filter that is neither a combo box, the client selector
        ''' nor a check box.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        ''' <summary>
        ''' Its label reads "Active Only?:".
        ''' </summary>
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label

        '- Grid
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds only Shared properties and no instance state. It is Friend, so it is not visible
        ''' outside the assembly. One set of values exists for all Fields instances, and each
        ''' constructor call overwrites every one of them.
        ''' </summary>
        Friend Structure Grid_Columns
                    '-- standard hidden columns needed above grid processing
                    Public Shared Property COLUMN_ISVALID As GridColumn
                    ''' <summary>
                    ''' Like the other five staff columns, it is Text and Hidden.
                    ''' </summary>
                    Public Shared Property COLUMN_HASCHANGED As GridColumn
                    Public Shared Property COLUMN_ISDELETED As GridColumn
                    Public Shared Property COLUMN_ERRORFLAG As GridColumn
                    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
                    Public Shared Property COLUMN_ERRORTEXT As GridColumn

                    '-- machine columns
                    Public Shared Property ClientID As GridColumn
                    ''' <summary>
                    ''' Hidden Integer column whose name matches the machine-range filter.
                    ''' </summary>
                    Public Shared Property MachineRangeID As GridColumn
                    Public Shared Property OrderTypeID As GridColumn
                    Public Shared Property PartID As GridColumn
                    Public Shared Property PartName As GridColumn

                    ''' <summary>
                    ''' The number in the name is part of the literal and has no meaning in the code
                    ''' here. Any rename must match the string passed to its GridColumn.
                    ''' </summary>
                    Public Shared Property PostSeparator29091 As GridColumn
                    Public Shared Property PartCode As GridColumn
                    Public Shared Property OrderTypeName As GridColumn
                    Public Shared Property ShortPartDetails As GridColumn
                    Public Shared Property ShortPartRemarks As GridColumn
                    ''' <summary>
                    ''' The only CheckBox column.
                    ''' </summary>
                    Public Shared Property IsActive As GridColumn

                    '-- standard buttons with change events covered by CloudStreet framework
                    Public Shared Property EditPartButton As GridColumn
        End Structure
    End Class

End Namespace
