' Defines a machine control systems list screen: header labels, one tab holding an editable grid,
' save and cancel buttons, and the grid's column set. The Fields constructor builds every control
' in a fixed order. It fills the shared Grid_Columns properties first, then creates the Grid from
' that type, keyed on the machine control system ID field. The Grid_DATA module keeps one cache
' item for the whole application and clears it once the data layer no longer has it or it has
' expired. SpawnParameters reports no spawn call values unless a caller sets them.
Option Strict Off
Option Explicit On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Labels
Imports MIRELIA.Common.DAL.Silos.MachineControlSystem
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Grids

Namespace MachineControlSystem.List

    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Builds every control once per screen instance, using the configuration only for the tab
        ''' strip's key handlers. The same "Machine Control Systems" security group is put on the
        ''' tab, the save button, the editable columns and the grid.
        ''' </summary>
        Sub New(ByVal configuration As Configuration)
            Me._cfg = configuration
            Me.HeaderPanelTitleLabel = New Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Control Systems"}
            Me.HeaderPanelSubTitleLabel = New Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The user name and role are joined into the caption when the screen is built, so
            ' later changes to the current user do not show up here.
            Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Control Systems"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Machine Control Systems"

            Me.GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Only the save button is flagged as a data action; the cancel button is the only
            ' button given a name.
            Me.GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Machine Control Systems"

            ' The six bookkeeping columns below are text columns with Hidden permission. Only the
            ' error button column gets a fixed width of 21 and is pinned to the left.
            Fields.Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            ' Hidden integer column whose field name is also passed to the Grid below as its key
            ' field.
            Fields.Grid_Columns.MachineControlSystemID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden)
            Fields.Grid_Columns.MachineControlSystemName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Control System", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Enabled, False, False, False, True, 100, Nothing, Nothing, "Machine Control Systems")
            Fields.Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.MachineControlSystem.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Machine Control Systems", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter)
            ' The merge and delete button columns are pinned to the right with widths of 68 and
            ' 22.
            Fields.Grid_Columns.EditMachineControlSystem_MergeButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITMACHINECONTROLSYSTEM_MERGEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Merge >>", 68, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Machine Control Systems")
            Fields.Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Enabled, False, True, False, False, Nothing, Nothing, Nothing, "Machine Control Systems")

            ' Grid_Columns is assigned above, before the Grid is created from its type. Because
            ' those properties are Shared, building a second Fields replaces the columns seen
            ' through that type for every instance.
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMID, CloudStreet.WinForms.Security.PermissionType.Enabled, False, False, False, False, True, False, "Machine Control Systems")

            'create tabstrip
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)
        End Sub

        ''' <summary>
        ''' Kept only for the custom key handlers that are wired up in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 481
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
        Public Property Grid As Grid

        ''' <summary>
        ''' Holds only Shared properties, so instances of the structure carry no data; it serves as
        ''' the column set handed to the Grid.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property MachineControlSystemID As GridColumn
            Public Shared Property MachineControlSystemName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property EditMachineControlSystem_MergeButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure
    End Class

    ''' <summary>
    ''' CacheItem is module level, so every caller shares one cached entry.
    ''' </summary>
    Friend Module Grid_DATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' Returns False when there is no cache item. When the data layer no longer holds the item,
        ''' or its expiry time has been reached, it also clears CacheItem, so later calls fail at
        ''' the first check without querying the data layer. For example, an expiry of 10:00 checked
        ''' at exactly 10:00 counts as expired because the comparison is &lt;=.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both operands, so the expiry is read even when the cache lookup already
            ' failed; CacheItem is known to be non-null here.
            If Not APSV.DataLayer.MachineControlSystem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags default to False, meaning that unless set, this screen reports no spawn call
        ''' value and no visible filter value.
        ''' </summary>
        Public Property HasSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class

End Namespace
