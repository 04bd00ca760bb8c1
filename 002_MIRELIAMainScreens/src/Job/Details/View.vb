' Builds a WinForms screen in two parts: a coloured header with labels and a button, and a tab
' dock with seven tab pages. Each layout is a list of sections; each section holds columns, each
' column holds rows, and each row holds cells. Each cell wraps one control from the shared
' Configuration's Fields and gives it an absolute or percent size and padding. CreateScreen calls
' the seven private builders, registers each result with the tab dock under a string key, and
' returns the outer LayoutPanel. Initialise then selects the Main tab by that key, so it depends
' on CreateScreen having run first.
Option Explicit On
Option Infer Off
Option Strict On

Imports MIRELIA.Common

Namespace Job.Details
''' <summary>
''' Keeps no state except the configuration. Every builder reads its controls from _cfg.Fields and
''' wraps them in new layout objects, so each placement uses the same control instances that other
''' code reaches through the configuration.
''' </summary>
Public Class View
	''' <summary>
	''' Set once in the constructor and shared by every builder. Its Fields member supplies every
	''' label, field, button, grid and the tab dock placed on the screen.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Stores the reference as given, without a null check. If the config is Nothing, the failure
	''' only appears later as a NullReferenceException, when Initialise or CreateScreen reads
	''' _cfg.Fields.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Selects the tab by the same string key that CreateScreen passes to AddTabToTabDock. The Main
	''' tab is registered only inside CreateScreen, so this call is meaningful only after that.
	''' Changing the key in one place and not the other breaks the link.
	''' </summary>
	Public Sub Initialise()
		' set initial active tab
		_cfg.Fields.Tabs.SelectTab("Main")
	End Sub

	''' <summary>
	''' Builds the outer screen from two sections: a fixed 118-pixel header and a content section
	''' that holds the tab dock. The seven tab pages are built and registered first, then the dock
	''' control goes into the content row, and the whole list is wrapped in a LayoutPanel tagged
	''' with the screen id. Every call builds new layout objects around the controls in _cfg.Fields.
	''' A WinForms control has only one parent at a time, so a second call would move those controls
	''' into the new panels.
	''' </summary>
	Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
		' Sections are reached by position below. Index 0 is the header and index 1 is the content
		' only because they are added in that order.
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'Header Panel
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
		' The header's single column carries the header id and takes its back and fore colours
		' from MAINFORMSV. Its three rows are 32, 32 and 29 pixels, which add up to 93. With 10
		' pixels of top and bottom padding that is 113, which fits in the 118-pixel section with 5
		' pixels to spare.
		viewSectionList(0).AddViewColumn(
				New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		' First header row, 32 pixels high, holding the title label and the user-info label side
		' by side.
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
		' The title's 100 percent width takes whatever the fixed 300-pixel user-info cell leaves.
		' On a 1000-pixel-wide column with 10 pixels of padding on each side, the title gets 1000
		' − 20 − 300 = 680 pixels.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
		' Fixed at 300 pixels, so the user info keeps its width when the window is resized and the
		' title absorbs the change.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
		' Second header row, also 32 pixels. ViewRows(1) below points at it because it is the
		' second row added to this column.
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
		' The subtitle is the only cell in this row, so its 100 percent width spans the whole
		' column.
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
		' The third row is 29 pixels, the same height the tab pages use for every field or button
		' row.
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The close button gets a fixed 160-pixel cell, and its 10-pixel right padding keeps a gap
		' before the next cell.
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CloseJobButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		' This trailing cell holds no control. Because the button is the first cell, it sits at
		' the leading edge of the row.
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())

		'Screen Content
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)
		' The content section and its column keep default sizes. The column is tagged with the
		' content id and gets its single row only after the tabs are registered.
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

		'content - panel
		_cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
		' Tab keys are plain strings with no shared constant. Any code that selects a tab, as
		' Initialise does with Main, must spell the key exactly as it is registered here.
		_cfg.Fields.Tabs.AddTabToTabDock("Machine", GetMachinePanel())
		' Each Get...Panel call builds a fresh panel around controls from _cfg.Fields, so the tab
		' order is the order of these calls.
		_cfg.Fields.Tabs.AddTabToTabDock("JobPmService", GetJobPmServicePanel())
		_cfg.Fields.Tabs.AddTabToTabDock("Installation", GetInstallationPanel())
		' Demonstration lays out three equal grid columns, while the other grid tabs use one or
		' two columns.
		_cfg.Fields.Tabs.AddTabToTabDock("Demonstration", GetDemonstrationPanel())
		' MachineIssue is the only tab builder here that adds no Cancel and Save section.
		_cfg.Fields.Tabs.AddTabToTabDock("MachineIssue", GetMachineIssuePanel())
		' Service is registered last, so it is the final tab in the dock.
		_cfg.Fields.Tabs.AddTabToTabDock("Service", GetServicePanel())

		'content - - main landing panel (shows data that is common to all tabs)
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell() With {
								.Control = _cfg.Fields.Tabs.TabDock
					}}})

		' The outer LayoutPanel receives the two-section list and is tagged with the screen id.
		' Initialise later acts on the tab dock held inside it.
		Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(viewSectionList) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds the Main tab. A full-height section holds two columns: on the left, twelve rows of
	''' labels and fields; on the right, the timesheet grid and the notes box. Below that sits a
	''' 35-pixel Cancel and Save row. Both columns are 100 percent wide, so they split the section's
	''' width equally.
	''' </summary>
	Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'first section splits into two columns for left and right.
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' Left column. Every row added to it is an absolute 29 pixels, so its needed height is
		' fixed at 12 × 29 = 348 pixels plus 20 pixels of padding, 368 in all, whatever the window
		' size.
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

		'row 0
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Label cells are a fixed 150 pixels and field cells are 100 percent, so the labels line
		' up in one column and the fields take the rest. Each cell's 6-pixel bottom padding is
		' taken out of the row's 29 pixels.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FullJobNumberTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FullJobNumberTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The index passed to ViewRows must equal the number of rows added before it. Inserting a
		' row means renumbering every later index, or cells go into the wrong row.
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 2
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobTypeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 3
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Same 150-pixel label and 100 percent field pairing as the rows above.
		viewSectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 4
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 5
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineControlSystemNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineControlSystemNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 6
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientOrderNumberTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientOrderNumberTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 7
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The date picker uses the same 150 and 100 percent pairing as the text boxes; the layout
		' does not vary by control type.
		viewSectionList(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobDateDatePicker_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobDateDatePicker, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 8
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Checkboxes follow the label-plus-field pattern too, with the box cell stretched to 100
		' percent like a text field.
		viewSectionList(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsWarrantyCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsWarrantyCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 9
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' This row holds two label-and-checkbox pairs. The fixed cells take 150 + 190 = 340
		' pixels, and the two 100 percent cells share what is left equally. On a 560-pixel inner
		' column that leaves 220 pixels, so each checkbox cell gets 110.
		viewSectionList(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsRepairCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsRepairCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		' The 15-pixel left padding separates the second label from the first checkbox. Its cell
		' is 190 pixels wide rather than the usual 150.
		viewSectionList(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsSoftwareUpgradeCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 190, .Padding = New Padding(15, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsSoftwareUpgradeCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 10
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobCreatedByUserDisplayNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobCreatedByUserDisplayNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'row 11
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' This is the last row of the left column (index 11). No further rows are added, so any
		' new row must be added before it is indexed.
		viewSectionList(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreatedDateTimeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreatedDateTimeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		' The right column is added only after the left column's rows are complete, which gives it
		' index 1. Both columns are 100 percent wide, so each gets half of the section's width.
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

		'columns (1) on the right side
		'row 0
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Row 0 of the right column holds the grid's label, an empty 100 percent spacer, then two
		' fixed 140-pixel buttons. The spacer absorbs all spare width, which pushes both buttons
		' to the right edge.
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TimesheetSummaryGrid_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
		' Each button has 6 pixels of left padding, which keeps a gap between it and the spacer or
		' the neighbouring button.
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_ViewTimesheetButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(6, 0, 0, 6)})
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_AddJobEngineerButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(6, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Row 1 is a 29-pixel row that holds only an empty cell, leaving a gap under the label and
		' buttons.
		viewSectionList(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
		'row 2 (100% to balance out the grid box)
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' Rows 2 and 4 are both 100 percent, so the grid and the notes box split the height left
		' after the three 29-pixel rows. With 400 pixels of column height, 380 remain after
		' padding; 380 − 87 = 293, about 146 pixels each.
		viewSectionList(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TimesheetSummaryGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 3
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Row 3 holds only the notes label. The notes box goes in the next row so that it can take
		' a percent height.
		viewSectionList(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		'row 4
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' Apart from the row height, the button section's column and its single 30-pixel row keep
		' default sizes, which leaves 5 pixels of the 35-pixel section unused by the row.
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		' An empty leading cell comes before Cancel and Save, so the two buttons are the last
		' cells in the row. Each button gets a fixed 100 pixels with 10 pixels of right padding.
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		' With AutoScroll on, scroll bars appear once the visible area is smaller than 1150 by
		' 447. The fixed content needs 368 pixels for the left column plus the 35-pixel button
		' section, 403 in all, so the minimum height leaves some room for the percent-sized grid
		' and notes.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

	End Function

	''' <summary>
	''' Builds the Machine tab. Eight label-and-text-box rows sit in a fixed 600-pixel left column,
	''' an empty filler column sits on the right, and the tab ends with the same Cancel and Save row
	''' pattern as the other tabs.
	''' </summary>
	Private Function GetMachinePanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'first column (for the left side)
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The width is an absolute 600 pixels here, unlike the Main tab, so the text boxes do not
		' widen with the window. A 600-pixel column minus 20 pixels of padding and a 150-pixel
		' label leaves 430 pixels for each text box.
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
		'row 0
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Each row repeats the 29-pixel height, 150-pixel label and 6-pixel bottom padding used
		' across this class. Eight rows need 232 pixels plus 20 pixels of padding.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCModelTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCModelTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCSerialNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCSerialNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 2
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCControlUnitTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCControlUnitTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 3
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OEMNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OEMNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 4
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.COANoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.COANoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 5
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainASoftwareTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainASoftwareTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 6
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainBSoftwareTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainBSoftwareTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 7
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Last row of the left column. ViewRows(7) matches because rows 0 to 7 were added in
		' order.
		viewSectionList(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LadderTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LadderTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'column 1 to balance out the grid box
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		' The second column holds one empty cell in a 100 percent row. As the only percent column,
		' it takes all the width beyond the left column's 600 pixels.
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' The button section is index 1 here because this panel has only one content section.
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		' Each tab places its own pair of Cancel and Save controls rather than reusing a single
		' pair.
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		' Same 1150 by 447 scroll minimum as the Main tab. The fixed content here is 252 pixels
		' plus the 35-pixel button section, 287 in all.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds a tab with a filter combo box across the top, a full-height grid beneath it, and a
	''' Cancel and Save row. The 39-pixel filter section and the 100 percent grid section are both
	''' added before any column, so their indices 0 and 1 are settled before the columns are filled.
	''' </summary>
	Private Function GetJobPmServicePanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'SECTION FOR FILTER COMBO BOX
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})
		' Adding the grid section here keeps it at index 1 and puts the button section, added
		' later, at index 2.
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

		'column 0 for the row - 0 SECTION
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The first column of the filter section is a 100 percent spacer holding only an empty
		' cell. It takes all width not claimed by the 500-pixel filter column, which pushes the
		' filter to the right.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

		'column 2 for the row - 0 SECTION
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
		' The filter column is an absolute 500 pixels. After 20 pixels of side padding and the
		' 150-pixel label, 330 pixels remain for the combo box.
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobPmService_PMSectionIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobPmService_PMSectionIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


		'SECTION FOR GRID ROW
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The grid is the only control in the 100 percent section, so it takes all the height
		' between the filter section and the button section.
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobPmServiceGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' The button section is index 2 because two sections were added above. The Cancel and Save
		' pair is laid out as on the other tabs.
		viewSectionList(2).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(2).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobPmServiceCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobPmServiceSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		' The minimum scroll height is 269 rather than 447. The only fixed parts are the 39-pixel
		' filter section and the 35-pixel button section; the rest goes to the grid.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds a tab of three grids, two stacked in the left column and one filling the right
	''' column, above a Cancel and Save row.
	''' </summary>
	Private Function GetInstallationPanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'SECTION FOR GRID ROW
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		'first row
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' Both rows in this column are 100 percent, so the two grids split the column's height
		' equally. With 400 pixels of height and 20 pixels of padding, each gets 190.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineInstallation_LatheGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'second row
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The second grid has the same weight as the first, so neither grows at the other's
		' expense.
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineInstallation_MachiningCentreGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'column (1)
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		'first and only row
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The right column has a single 100 percent row, so this grid spans the full height that
		' the two left grids share. Both columns are 100 percent wide, so the two sides are equal
		' in width.
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobCheckList_ItemsCheckedGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})



		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' The button section is index 1, following the single content section.
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		' Same 1150 by 447 minimum as the Main tab. Nothing is fixed here except the 35-pixel
		' button section.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds a tab with three equal 100 percent columns, each a 29-pixel label row above a 100
	''' percent grid row, followed by a Cancel and Save row. At a width of 1150, each column gets
	''' about 383 pixels before its 20 pixels of side padding.
	''' </summary>
	Private Function GetDemonstrationPanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'first column (0)
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		'row 0
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The label sits in a fixed 150-pixel cell and this row has no second cell.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobOperatorGrid_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The grid takes all the height below the label row, since it is the column's only percent
		' row.
		viewSectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobOperatorGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'column (1)
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		'row 0
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Column 1 repeats the label-over-grid pattern of column 0.
		viewSectionList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobCheckList_ItemsDemonstratedGrid_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobCheckList_ItemsDemonstratedGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'column (2)
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		'row 0
		viewSectionList(0).ViewColumns(2).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Column 2 follows the same pattern. Indices 0, 1 and 2 come from the order of the
		' AddViewColumn calls in this section.
		viewSectionList(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AdditionalDemoItemGrid_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(0).ViewColumns(2).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		viewSectionList(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AdditionalDemoItemGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' Section index 1 holds the buttons, as in the other single-content-section tabs.
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DemonstrationCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DemonstrationSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds a tab with an add button above a full-height grid. Unlike the other tab builders, it
	''' adds no Cancel and Save section, so the panel has only two sections.
	''' </summary>
	Private Function GetMachineIssuePanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'-----first row
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})
		' The grid section is added straight after the button section, so it is index 1.
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

		'first column
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' The add button sits in a fixed 160-pixel cell followed by a 100 percent spacer, which
		' keeps the button at 160 pixels on the left while the spacer absorbs the rest.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineIssue_AddIssueAction_AddButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
		'-----ROW 2
		'first column
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The grid fills the whole percent section below the button row.
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineIssueGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		' The minimum height is 229. The only fixed section is the 39-pixel button section; the
		' grid takes the rest.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds a tab with an engineer filter across the top, two 100 percent columns of fields
	''' below, and a Cancel and Save row. Labels use 170-pixel cells in the filter row and the left
	''' column but 150-pixel cells in the right column, so the fields in the two columns start at
	''' different offsets.
	''' </summary>
	Private Function GetServicePanel() As CloudStreet.WinForms.Layout.Panels.Panel
		Dim viewSectionList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

		'SECTION FOR FILTER COMBO BOX
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		'column 0 for the row - 0 SECTION
		viewSectionList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' Here the filter label and combo box span the full width, unlike the other filter tab,
		' which pushes its filter to the right with a spacer column.
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Service_JobEngineerIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Service_JobEngineerIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


		'SECTION FOR LEFT GRID ROW
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' In the left column, rows 0 and 2 to 5 are a fixed 29 pixels and row 1 is 100 percent, so
		' the remarks box in row 1 absorbs all spare height.
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AcceptanceEngineerTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AcceptanceEngineerTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The label and the remarks box share the stretched row, so the label's cell is as tall as
		' the row.
		viewSectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EngineerRemarksTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EngineerRemarksTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 2
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(1).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsMachineFullyOperationalCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsMachineFullyOperationalCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 3
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(1).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsSafetyFunctionsOperationalCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsSafetyFunctionsOperationalCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 4
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' This row holds a label, a 40-pixel checkbox cell, a 160-pixel button and a 100 percent
		' spacer, with fixed cells totalling 170 + 40 + 160 = 370 pixels. The spacer takes the
		' leftover width, so the checkbox and button keep their fixed sizes.
		viewSectionList(1).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsCompleteCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsCompleteCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 40, .Padding = New Padding(0, 0, 0, 6)})
		' The 6-pixel left padding separates the button from the checkbox.
		viewSectionList(1).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Service_JobCompleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

		'row 5
		viewSectionList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		' In row 5 the date picker takes the percent width and the button is fixed at 160 pixels
		' at the end of the row. On a 500-pixel inner column, the picker gets 500 − 170 − 160 =
		' 170 pixels.
		viewSectionList(1).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ReportIssueDateDatePicker_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ReportIssueDateDatePicker, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Service_IssueReportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)})


		'SECTION FOR RIGHT GRID ROW
		viewSectionList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		' The right column has a 29-pixel combo box row above a 100 percent remarks row, matching
		' the top two rows of the left column.
		viewSectionList(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
		viewSectionList(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AcceptanceCustomerContactIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AcceptanceCustomerContactIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		'row 1
		viewSectionList(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
		' The left column has five fixed 29-pixel rows (145 pixels) and this column has only one
		' (29), while both sit in the same section. So this remarks box is 116 pixels taller than
		' the engineer remarks box.
		viewSectionList(1).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CustomerRemarksTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		viewSectionList(1).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CustomerRemarksTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		'bottom button row section
		viewSectionList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
		' The button section is index 2, after the filter section and the field section.
		viewSectionList(2).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
		'buttons Row
		viewSectionList(2).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		viewSectionList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		' Minimum 1150 by 447. The fixed heights are the 39-pixel filter section, 145 pixels of
		' fixed rows plus 20 of padding in the left column, and the 35-pixel button section, 239
		' in total.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSectionList) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
	End Function

End Class
End Namespace
