Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Silos

Namespace Supplier.Selector
	''' <summary>
	''' Builds the picker's controls and grid columns. The current SupplierID and SupplierName are what
	''' the dialog hands back.
	''' </summary>
	Public Class Fields
		Implements IFields

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

		Public Property MainClearButton As Button
		Public Property MainCancelButton As Button

		Public Property SearchTextBox_Label As Label
		Public Property SearchTextBox As NonMaskedTextBox
		Public Property SupplierID As Integer? = Nothing
		Public Property SupplierName As String = Nothing
		Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
		Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label

		''' <summary>
		''' These are Shared. Every new Fields reassigns them, and BusinessLogic reads them through
		''' the type rather than through an instance.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property SupplierID As GridColumn
			Public Shared Property SupplierName As GridColumn

			Public Shared Property SelectButton As GridColumn
		End Structure

		Public Sub New(ByVal configuration As Configuration)


			HeaderPanelTitleLabel = New Label
			With HeaderPanelTitleLabel
				.Font = StyleHelper.GetFont(14, False, False)
				.ForeColor = Color.White
				.Caption = "Select Supplier"
			End With

			HeaderPanelSubTitleLabel = New Label
			With HeaderPanelSubTitleLabel
				.Font = StyleHelper.GetFont(12, False, False)
				.ForeColor = Color.Yellow
			End With

			MainCancelButton = New Button
			With MainCancelButton
				.Caption = "&Cancel"
				' Both buttons are built with DefaultTabStop False; Cancel is also reachable
				' through Esc, which is set in ShowScreen.
				.DefaultTabStop = False
			End With

			MainClearButton = New Button
			With MainClearButton
				.Caption = "C&lear"
				.DefaultTabStop = False
			End With

			SearchTextBox_Label = New Label
			With SearchTextBox_Label
				.Caption = "Search:"
				.ControlPermissions.DesignPermissionType = PermissionType.Enabled
			End With

			SearchTextBox = New NonMaskedTextBox
			With SearchTextBox
				.Name = "SearchTextBox"
				With .ControlPermissions
					.SecurityGroup = "Universal Full Access"
					.DesignPermissionType = PermissionType.Enabled
				End With
			End With

			' The hidden SupplierID column holds the key that the grid is built on and that
			' SelectRow uses.
			Grid_Columns.SupplierID =
			  New GridColumn(
				Supplier_Search.Fields.SUPPLIERID,
				ColumnType.Text,
				PinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left,
				permissionType:=PermissionType.Hidden
			  )

			Grid_Columns.SupplierName =
			  New GridColumn(
				Supplier_Search.Fields.SUPPLIERNAME,
				ColumnType.Text,
				"Supplier",
				PinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left,
				securityGroup:="Universal Full Access",
				permissionType:=PermissionType.ReadOnly
			  )

			' The name "GRID_SELECTBUTTON" is repeated as a literal in Grid_RowDoubleClick.
			' Enabled permission meets the first branch of the double-click check there.
			Grid_Columns.SelectButton =
			 New GridColumn(
			  "GRID_SELECTBUTTON",
			  ColumnType.Button,
			  "Select",
			  55,
			  Telerik.WinControls.UI.PinnedColumnPosition.Right,
			  permissionType:=PermissionType.Enabled,
			  isDataAction:=True,
			  securityGroup:="Universal Full Access"
			 )
			' All columns are assigned above, before the Grid_Columns type is passed to the grid.
			' SUPPLIERID is given as the row key.
			Grid = New Grid(
			  "Grid",
			  GetType(Grid_Columns),
			  Supplier_Search.Fields.SUPPLIERID,
			  PermissionType.Enabled,
			  securityGroup:="Universal Full Access"
			)

		End Sub

	End Class
End Namespace
