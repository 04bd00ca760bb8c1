' Builds the client list screen's controls in the constructor and exposes them as public
' properties: header labels, the filter panel with its buttons and filter inputs, one "Clients"
' tab with its action buttons, and a grid. The grid's columns are created into shared properties
' of the nested Grid_Columns structure before the Grid itself is created, and the Grid receives
' only that structure's type. The stored configuration is used once, at the end, to set up key
' handling on the tab strip. Each new instance reassigns the shared column properties.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Client.List
''' <summary>
''' Builds every control of the client list screen in the constructor. Nothing here wires events or loads data.
''' </summary>
Public Class Fields
  Implements IFields
  ''' <summary>
  ''' Set as the constructor's first step and read only at its last line, by
  ''' Tabs.UseCustomKeyHandlers, so it must be assigned before that call.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Header Panel "
  ''' <summary>
  ''' Only the title and subtitle labels implement IFields; every other property here is reachable
  ''' only through this concrete class.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' Not part of IFields. Its caption is computed once, when the instance is built.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As Label
#End Region
#Region " Filter Panel "
  ''' <summary>
  ''' The four filter panel buttons are all given a height of 29 after their initializers, matching
  ''' the tab's action buttons.
  ''' </summary>
  Public Property FilterPanelClearButton As Button
  Public Property FilterPanelFilterButton As Button
  Public Property FilterPanelExpandedFilterLabel As Label
  Public Property FilterPanelCollapsedFilterLabel As Label
  Public Property FilterPanelCollapseButton As Button
  Public Property FilterPanelExpandButton As Button
  ''' <summary>
  ''' Starts with an empty caption and gets the same Enabled design permission as the filter panel
  ''' labels.
  ''' </summary>
  Public Property Filter_ValidationLabel As Label
#End Region
#Region " Tabs Panel "
  ''' <summary>
  ''' Nullable with a fixed default. Nothing in this class changes it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 471
  ''' <summary>
  ''' Created last in the constructor and holds only GridTab.
  ''' </summary>
  Public Property Tabs As TabStrip
  Public Property GridTab As Tab
  Public Property AddClientButton As Button
  Public Property ExportClientReportButton As Button
  Public Property ExportClientListReportButton As Button
  Public Property RelationshipContactUIDFilterComboBox As ComboBox
  Public Property RelationshipContactUIDFilterComboBox_Label As Label
  Public Property MainRegionIDFilterComboBox As ComboBox
  Public Property MainRegionIDFilterComboBox_Label As Label
  Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
  Public Property DBSearchTextFilterTextBox_Label As Label
  ''' <summary>
  ''' Created after every Grid_Columns property has been assigned.
  ''' </summary>
  Public Property Grid As Grid
  ''' <summary>
  ''' Helper structure that encapsulates the grid columns.
  ''' </summary>
  Friend Structure Grid_Columns
    ''' <summary>
    ''' The COLUMN_* properties take literal strings as their column names. The data columns below
    ''' take their names from the Client_List.Fields constants.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' The ID columns are Integer and Hidden. ClientID uses the same CLIENTID constant that is
    ''' passed to the Grid constructor.
    ''' </summary>
    Public Shared Property ClientID As GridColumn
    Public Shared Property MainRegionID As GridColumn
    Public Shared Property RelationshipContactUID As GridColumn
    Public Shared Property ClientName As GridColumn
    Public Shared Property RelationshipContactUserDisplayName As GridColumn
    Public Shared Property MainRegionName As GridColumn
    Public Shared Property ClientReferenceNumber As GridColumn
    Public Shared Property NatureOfBusiness As GridColumn
    Public Shared Property NumberOfEmployees As GridColumn
    Public Shared Property ApplicationCode As GridColumn
    Public Shared Property BusinessCode As GridColumn
    Public Shared Property MaterialCode As GridColumn
    Public Shared Property IsRepeatCustomer As GridColumn
    Public Shared Property ClientNotes As GridColumn
    Public Shared Property VATNumber As GridColumn

    ''' <summary>
    ''' Named with a literal string and typed Button. It is the only column that is pinned right.
    ''' </summary>
    Public Shared Property EditClientButton As GridColumn
  End Structure
#End Region

#Region " Constructor "
  ''' <summary>
  ''' Steps run in a fixed order: header, filter panel, tab and buttons, filter inputs, grid
  ''' columns, grid, then tab strip. The grid has to come after its columns, and the tab strip after
  ''' GridTab and _cfg.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration

    ' The title and both "Filters" labels use GetFont size 14. The subtitle uses 12 and the user
    ' info uses 8.25, all with the same two False flags.
    HeaderPanelTitleLabel = New Label With { _
      .Font = StyleHelper.GetFont(14, False, False), _
      .ForeColor = System.Drawing.Color.White, _
      .Caption = "Clients" _
    }

    ' The subtitle gets a font and a yellow colour here but no caption.
    HeaderPanelSubTitleLabel = New Label With { _
      .Font = StyleHelper.GetFont(12, False, False), _
      .ForeColor = System.Drawing.Color.Yellow _
    }

    ' Joins the current user's display name and role with " - ", so a user "Ann" with role "Admin"
    ' gives "Ann - Admin". AutoSize is turned off so that the TopRight alignment works inside the
    ' label's fixed bounds.
    HeaderPanelUserInfoLabel = New Label With { _
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, _
      .AutoSize = False, _
      .Font = StyleHelper.GetFont(8.25, False, False), _
      .ForeColor = System.Drawing.Color.White, _
      .TextAlignment = System.Drawing.ContentAlignment.TopRight _
    }

    FilterPanelExpandedFilterLabel = New Label With { _
      .Caption = "Filters", _
      .Font = StyleHelper.GetFont(14, False, False), _
      .ForeColor = System.Drawing.Color.White _
    }

    ' Carries the same caption as the expanded label but with vertical text orientation.
    FilterPanelCollapsedFilterLabel = New Label With { _
      .Caption = "Filters", _
      .Font = StyleHelper.GetFont(14, False, False), _
      .ForeColor = System.Drawing.Color.White, _
      .TextOrientation = System.Windows.Forms.Orientation.Vertical _
    }

    ' Height is set as a separate statement after the initializer. The same pattern is used for
    ' every button and filter input below.
    FilterPanelCollapseButton = New Button With {.Caption = "<<"}
    FilterPanelCollapseButton.Height = 29

    FilterPanelExpandButton = New Button With {.Caption = ">>"}
    FilterPanelExpandButton.Height = 29

    ' The ampersand marks the access key letter. The letters here are F and L, and the tab buttons
    ' use A, X and I, so no two clash.
    FilterPanelFilterButton = New Button With {.Caption = "&Filter"}
    FilterPanelFilterButton.Height = 29

    FilterPanelClearButton = New Button With {.Caption = "C&lear"}
    FilterPanelClearButton.Height = 29

    ' Shares the 8-point font size with the user info label, but its second GetFont flag is True.
    ' Its colour is given as red, green and blue components.
    Filter_ValidationLabel = New Label With { _
      .Caption = "", _
      .Font = StyleHelper.GetFont(8, True, False), _
      .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91) _
    }

    ' The filter panel labels, filter inputs and their captions all share the Enabled design
    ' permission.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

    ' The name "Grid" is the same string passed as the second TabStrip argument at the end of the
    ' constructor, so keep the two in step.
    GridTab = New Tab With {
      .Name = "Grid",
      .Caption = "Clients"
    }
    ' "Clients" is the security group on this tab, all three buttons, the three captioned columns,
    ' the edit button column and the Grid.
    GridTab.ControlPermissions.SecurityGroup = "Clients"
    AddClientButton = New Button With {
      .Caption = "&Add Client",
      .Name = "AddClient"
    }
    AddClientButton.Height = 29
    ' Only Add Client is flagged as a data action. Both export buttons set IsDataAction to False
    ' explicitly.
    AddClientButton.IsDataAction = True
    AddClientButton.ControlPermissions.SecurityGroup = "Clients"
    ExportClientReportButton = New Button With {
      .Caption = "E&xport Client Report",
      .Name = "ExportClientReport"
    }
    ExportClientReportButton.Height = 29
    ExportClientReportButton.IsDataAction = False
    ExportClientReportButton.ControlPermissions.SecurityGroup = "Clients"
    ExportClientListReportButton = New Button With {
      .Caption = "Export Cl&ient List",
      .Name = "ExportClientListReport"
    }
    ExportClientListReportButton.Height = 29
    ExportClientListReportButton.IsDataAction = False
    ExportClientListReportButton.ControlPermissions.SecurityGroup = "Clients"

    ' The filter inputs are marked IsFilter and are 23 high, shorter than the 29-high buttons.
    ' Each input and its label get the Enabled design permission.
    RelationshipContactUIDFilterComboBox = New ComboBox With {
      .Name = "RelationshipContactUIDFilterComboBox",
      .IsFilter = True
    }
    RelationshipContactUIDFilterComboBox.Height = 23
    RelationshipContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    RelationshipContactUIDFilterComboBox_Label = New Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Relationship:"
    }
    RelationshipContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    MainRegionIDFilterComboBox = New ComboBox With {
      .Name = "MainRegionIDFilterComboBox",
      .IsFilter = True
    }
    MainRegionIDFilterComboBox.Height = 23
    MainRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    MainRegionIDFilterComboBox_Label = New Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Region:"
    }
    MainRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    DBSearchTextFilterTextBox = New NonMaskedTextBox With {
      .Name = "DBSearchTextFilterTextBox",
      .IsFilter = True
    }
    DBSearchTextFilterTextBox.Height = 23
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
    DBSearchTextFilterTextBox_Label = New Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Search:"
    }
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

    ' The six bookkeeping columns are all Text and Hidden. Only the error button column gets the
    ' value 21 in the fourth argument and a left pin.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

    Grid_Columns.ClientID = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.CLIENTID, ColumnType.Integer, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.MainRegionID = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.MAINREGIONID, ColumnType.Integer, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.RelationshipContactUID = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.RELATIONSHIPCONTACTUID, ColumnType.Integer, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    ' Only the client name, relationship contact name and region name columns get a caption,
    ' ReadOnly and the "Clients" group. The ID and detail columns stay caption-less with
    ' Hidden.
    Grid_Columns.ClientName = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.CLIENTNAME, ColumnType.Text, _
        "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, _
        "Clients" _
    )

    ' Uses the same long argument form as ClientName. Only the caption, the numeric argument (100,
    ' 30, 50) and the field constant differ among the three captioned columns.
    Grid_Columns.RelationshipContactUserDisplayName = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.RELATIONSHIPCONTACTUSERDISPLAYNAME, ColumnType.Text, _
        "Relationship Contact", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, _
        "Clients" _
    )

    Grid_Columns.MainRegionName = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.MAINREGIONNAME, ColumnType.Text, _
        "Region", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, _
        "Clients" _
    )

    ' From here to VATNumber the detail columns use the short six-argument form with Hidden.
    ' NumberOfEmployees is Integer and IsRepeatCustomer is CheckBox, while the rest are Text.
    Grid_Columns.ClientReferenceNumber = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.CLIENTREFERENCENUMBER, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.NatureOfBusiness = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.NATUREOFBUSINESS, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    ' NumberOfEmployees and the three ID columns are the only Integer columns.
    Grid_Columns.NumberOfEmployees = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.NUMBEROFEMPLOYEES, ColumnType.Integer, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.ApplicationCode = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.APPLICATIONCODE, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.BusinessCode = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.BUSINESSCODE, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.MaterialCode = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.MATERIALCODE, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    ' IsRepeatCustomer is the only CheckBox column.
    Grid_Columns.IsRepeatCustomer = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.ISREPEATCUSTOMER, ColumnType.CheckBox, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.ClientNotes = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.CLIENTNOTES, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    Grid_Columns.VATNumber = New GridColumn( _
        MIRELIA.Common.DAL.Silos.Client_List.Fields.VATNUMBER, ColumnType.Text, _
        Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden _
    )

    ' The per-row edit button column is pinned right and shows ">>". Unlike the data columns, it
    ' uses Enabled.
    Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Clients")

    ' Receives the Grid_Columns type rather than the column objects, so every column property has
    ' to be assigned above this line. The CLIENTID field name and the "Clients" group are passed
    ' as well.
    Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Common.DAL.Silos.Client_List.Fields.CLIENTID,
                    PermissionType.Enabled, False, False, False, False, False, False, "Clients")

    ' A one-element tab list. UseCustomKeyHandlers reads the configuration stored at the top of
    ' the constructor.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub
#End Region

End Class
End Namespace
