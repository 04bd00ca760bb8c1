' Defines the machine range list screen: header labels, one tab with save and cancel buttons, and
' a grid whose columns are shared properties of a nested structure. The constructor first builds
' the labels, tab and buttons. It then assigns every column property before creating the Grid from
' GetType(Grid_Columns), and builds the TabStrip last. The column properties are Shared, so each
' new Fields instance replaces the column objects that any earlier instance assigned. The string
' "Machine Ranges" is repeated as the security group on the tab, save button, grid and visible
' columns.
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MachineRangeSilo = MIRELIA.Common.DAL.Silos.MachineRange

Namespace MachineRange.List
Public Class Fields : Implements IFields

#Region "Member Variables"

    ''' <summary>
    ''' Kept from the constructor; in this class it is only read when the tab strip's custom key
    ''' handlers are installed.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Object Models"

    ''' <summary>
    ''' Holds GridColumn definitions, not row data; because every member is Shared, there is one set
    ''' per application domain, overwritten by each constructor run.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property MachineRangeID As GridColumn
        Public Shared Property MachineRangeName As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property EditMachineRange_MergeButton As GridColumn
        Public Shared Property DeleteButton As GridColumn

    End Structure

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Nullable, so a caller may clear the screen ID; a new instance starts with 478.
    ''' </summary>
    Public Property AppScreenID As Integer? = 478

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    ''' <summary>
    ''' The grid's cancel button.
    ''' </summary>
    Public Property GridCancelButton As Button
    ''' <summary>
    ''' Assigned in the constructor after all Grid_Columns members, keyed on the machine range ID
    ''' field.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Setup workspace information

        HeaderPanelTitleLabel = New Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Machine Ranges"}
        HeaderPanelSubTitleLabel = New Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is composed once, as the display name, " - ", then the role, so it does not
        ' follow later changes to the current user.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Setup tab layout for this page

        GridTab = New Tab With {.Name = "Grid", .Caption = "Machine Ranges"}
        ' Ties the tab to the same security group that the save button, grid and editable columns
        ' use, so their permissions are checked against one name.
        GridTab.ControlPermissions.SecurityGroup = "Machine Ranges"

        ' Has a Name but no IsDataAction flag, unlike the save button, which has the flag but no
        ' Name.
        GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
        GridCancelButton.Height = 29
        GridCancelButton.DefaultTabStop = False

        ' Marked as a data action; the cancel button is not.
        GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save"}
        GridSaveButton.Height = 29
        GridSaveButton.DefaultTabStop = False

        GridSaveButton.ControlPermissions.SecurityGroup = "Machine Ranges"

        ' The six COLUMN_ bookkeeping columns are Text, Hidden, uncaptioned and carry no security
        ' group; only COLUMN_ERRORBUTTON differs, with width 21 and a left pin.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned left with width 21, while the other five bookkeeping columns are unpinned with no
        ' width.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Integer key column uses the same silo field name that is passed to the Grid
        ' constructor as its key, and stays Hidden.
        Grid_Columns.MachineRangeID = New GridColumn(MachineRangeSilo.Fields.MACHINERANGEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Name and Active use PermissionType.Enabled, while the six columns above use Hidden.
        Grid_Columns.MachineRangeName = New GridColumn(MachineRangeSilo.Fields.MACHINERANGENAME, ColumnType.Text, "Machine Range", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 100, Nothing, Nothing, "Machine Ranges", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shown as a combo box 60 wide with centered content; it is the only column whose
        ' eighteenth argument is True.
        Grid_Columns.IsActive = New GridColumn(MachineRangeSilo.Fields.ISACTIVE, ColumnType.ComboBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Machine Ranges", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both action buttons are pinned right, 68 and 22 wide; the merge button sets the seventh
        ' argument to True, the delete button leaves it False.
        Grid_Columns.EditMachineRange_MergeButton = New GridColumn("GRID_EDITMACHINERANGE_MERGEBUTTON", ColumnType.Button, "Merge >>", 68, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Machine Ranges", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, False, True, False, False, Nothing, Nothing, Nothing, "Machine Ranges", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Must run after every Grid_Columns assignment above, since the grid is built from that
        ' structure's type and would otherwise see unset columns.
        Grid = New Grid("Grid", GetType(Grid_Columns), MachineRangeSilo.Fields.MACHINERANGEID, PermissionType.Enabled, False, False, False, False, True, False, "Machine Ranges", True, Nothing, Nothing, Nothing, False, False)

        ' Finalize layout
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Done after the strip exists and receives the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

End Class
End Namespace
