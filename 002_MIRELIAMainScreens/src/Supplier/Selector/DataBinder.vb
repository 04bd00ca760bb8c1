Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Supplier.Selector

	Public Class DataBinder

		Public Property IsDirty As Boolean = False

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' This is the main data binding routine. 
		''' It is responsible for populating the grid records.
		''' </summary>
		Public Sub Refresh_Grid()
			With _cfg.Fields
				.Grid.ControlPermissions.ResetState()
				' With no supplier, no search text and IsDisplayOnLoad off, the grid gets
				' PermissionType.Hidden and no query runs.
				If Not .SupplierID.HasValue And .SearchTextBox.Value Is Nothing And Not _cfg.IsDisplayOnLoad Then
					.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Hidden
				Else
					.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

					If (.SupplierID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised) OrElse
					_cfg.IsDisplayOnLoad Then
						Grid_DATA.CacheItem =
					  APSV.DataLayer.Supplier_Search.Get(
						.SearchTextBox.Value,
						.SupplierID
					  )

						' A failed search becomes a ScreenDataException. Refresh and
						' SearchTextBox_Validated catch it and abort the screen.
						If Not Grid_DATA.CacheItem.Success Then
							Throw New ScreenDataException(Grid_DATA.CacheItem)
						End If

						.Grid.RefreshGrid(
						  Grid_DATA.CacheItem.Data
						)

						' Preselection happens only on first load. When no row is current, the
						' text is cleared and the search handler runs again, which drops SupplierID
						' if the text counts as changed.
						If .SupplierID.HasValue AndAlso Not _cfg.IsInitialised Then
							.Grid.SelectRow(.SupplierID)
							If .Grid.CurrentRow IsNot Nothing Then
								.SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierName)
							Else
								.SearchTextBox.Value = Nothing
								_cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
							End If
						End If
					End If
				End If

				.Grid.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Binds controls to the Fields
		''' </summary>
		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed so that setting the values does not fire the search
				' handlers.
				WFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then
					.SupplierID = Nothing
					.SupplierName = Nothing
					.SearchTextBox.Value = Nothing
				End If

				' The spawn SupplierID is always applied, even straight after the reset above.
				.SupplierID = _cfg.SpawnParameters.SupplierID

				WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub

	End Class
End Namespace
