' Wires the editor's controls to BusinessLogic in its constructor: the Save and Cancel clicks and
' the target-model combo's selection change. It keeps no state of its own. It relies on
' Configuration having created Fields and BusinessLogic before it, as Initialise does.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.GridViews
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.ComboBoxes

Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Modules
Imports CloudStreet.WinForms.Interfaces

Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Data

Namespace MachineModel_Merge.Editor

	Public Class Controller
		Sub New(config As Configuration)

			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.NewMachineModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewMachineModelIDComboBox_SelectedValueChanged

			End With

		End Sub

	End Class

End Namespace
