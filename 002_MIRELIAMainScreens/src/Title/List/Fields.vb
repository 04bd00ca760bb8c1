' Builds, in its constructor, the title list screen's header labels, its one tab with save and
' cancel buttons, the grid column definitions, and then the grid and tab strip. Columns are stored
' in shared properties of Grid_Columns, and the grid, built last, receives that structure's type.
' Because those properties are shared, each new Fields replaces the columns that any earlier
' instance sees.
#Region "Imports"

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports System.Drawing
Imports Telerik.WinControls.UI
#End Region

Namespace Title.List

	''' <summary>
	''' Holds the header labels, tab, buttons and grid column definitions for the title list
	''' screen.
	''' </summary>
	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

#Region "Fields"

#Region "General"
		Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		''' <summary>
		''' Unlike the two labels above, this one implements no IFields member, so code holding only
		''' the interface cannot reach it.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

#End Region

#Region "Tabs"
		Public Property Tabs As TabStrip

#Region "Tab 1"
		Public Property GridTab As Tab
		Public Property GridSaveButton As Button
		Public Property GridCancelButton As Button
#End Region

#End Region

#Region "Grid"

		''' <summary>
		''' Has only shared properties, so it holds no per-instance data; the constructor fills them
		''' before the Grid receives the structure's type.
		''' </summary>
		Friend Structure Grid_Columns

#Region "Built-in Columns"
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn

			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
#End Region

#Region "Custom Columns"
			Public Shared Property TitleID As GridColumn
			Public Shared Property TitleName As GridColumn
			Public Shared Property IsActive As GridColumn
#End Region

#Region "Grid Buttons"
			Public Shared Property DeleteButton As GridColumn
#End Region

		End Structure

		Public Property Grid As Grid

#End Region

#End Region

		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Titles"}
			HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption is built once, here, from the current user, so a display name "Admin
			' User" with role "Manager" shows "Admin User - Manager".
			HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' The name "Grid" is the same string passed to the TabStrip at the end of the
			' constructor.
			GridTab = New Tab() With {.Name = "Grid", .Caption = "Titles"}
			GridTab.ControlPermissions.SecurityGroup = "Titles"
			GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			' Unlike the cancel button, save is a data action and carries the "Titles" security
			' group.
			GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "Titles"

			' Built-in columns are all text and hidden; of these, only the error button is given a
			' width (21) and pinned left.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, pinnedColumnPosition:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, pinnedColumnPosition:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, pinnedColumnPosition:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, pinnedColumnPosition:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, pinnedColumnPosition:=PinnedColumnPosition.Left, permissionType:=PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, permissionType:=PermissionType.Hidden)

			Grid_Columns.TitleID = New GridColumn(Common.DAL.Silos.Title.Fields.TITLEID, ColumnType.Integer, permissionType:=PermissionType.Hidden)
			' Arguments here are positional: after the caption "Title", positions four to nine are
			' empty, and True and 100 fill the tenth and eleventh, so a lost or extra comma shifts
			' them onto other parameters.
			Grid_Columns.TitleName = New GridColumn(Common.DAL.Silos.Title.Fields.TITLENAME, , "Title", , , , , , , True, 100, securityGroup:="Titles")
			' Also positional: 60 is fourth, the group "Titles" fourteenth, and True and
			' MiddleCenter are eighteenth and nineteenth, whereas TitleName and DeleteButton pass
			' the group by name.
			Grid_Columns.IsActive = New GridColumn(Common.DAL.Silos.Title.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, , , , , , , , , , "Titles", , , , True, ContentAlignment.MiddleCenter)

			Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, Width:=22, pinnedColumnPosition:=PinnedColumnPosition.Right, IsDeletedLogic:=True, Caption:="X", securityGroup:="Titles")

			' Built after every column is assigned; its third argument is the same TITLEID field
			' name that the hidden TitleID column uses.
			Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Common.DAL.Silos.Title.Fields.TITLEID, PermissionType.Enabled, securityGroup:="Titles")
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

	End Class

End Namespace
