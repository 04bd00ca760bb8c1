' Builds the machine details screen as a tree of layout sections, columns, rows and cells, placing
' controls that the Configuration object already holds. CreateScreen assembles a fixed-height
' header with titles and action buttons above a content area that holds the tab dock. It also
' registers the "Main" tab, whose body GetMainPanel builds as two fixed-width columns of label and
' field pairs with a Cancel and Save strip beneath. Initialise selects that tab by name, and only
' CreateScreen adds it, so CreateScreen has to run first. No control is created here; every
' control comes from the shared Configuration.Fields, and this class only decides where each one
' sits and how big it is.
Namespace Machine.Details
''' <summary>
''' Keeps no layout state between calls. Each CreateScreen call builds new section objects around
''' the same control instances from the configuration and calls AddTabToTabDock again, so calling it
''' twice places those controls in two layout trees.
''' </summary>
Public Class View
  ''' <summary>
  ''' The only state. It supplies every control placed here and the tab set, and it is ReadOnly, so
  ''' it is never replaced after construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Stores the configuration without checking it. A Nothing argument only fails later, when
  ''' Initialise or CreateScreen reads _cfg.Fields.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' CreateScreen is the only place in this class that adds a tab called "Main", so this selection
  ''' assumes that call has already happened. The literal here has to stay the same as the one
  ''' passed to AddTabToTabDock.
  ''' </summary>
  Public Sub Initialise()
    _cfg.Fields.Tabs.SelectTab("Main")
  End Sub

  ''' <summary>
  ''' Returns a two-section layout: section 0 is the header and section 1 is the content area
  ''' holding the tab dock. Sections, columns and rows are later addressed by position, as in
  ''' sections(0).ViewColumns(0).ViewRows(2). Those indices stay right only while the Add calls keep
  ''' their current order, because inserting a row earlier shifts every later index.
  ''' </summary>
  Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
    ' Header height is fixed at 118. The three rows below take 32 + 32 + 29 = 93, and the column's
    ' padding of 10 at top and bottom brings that to 113, leaving 5 pixels spare. A row made
    ' taller by more than that needs this value raised as well.
    sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
    ' The single header column carries the library's HEADER_PANEL Id and takes its back and fore
    ' colours from MAINFORMSV.
    sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    ' The title cell has percent width while the user info cell is fixed at 300. When the screen
    ' widens, only the title cell grows and the user info cell keeps a constant 300.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    ' The action button row is 29 high, the same height as every fixed field row on the Main tab.
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Button cells are all fixed width: 165 + 160 × 4 + 213 = 1018 pixels in total. Each cell
    ' includes a right padding of 10 that spaces it from the next button, so adding or removing a
    ' button changes that total.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ViewAncillaryEquipmentButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ViewSparePartButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ViewIssueButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ViewJobButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EditMachineButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 213, .Padding = New Padding(0, 0, 10, 0)})
    ' An empty cell after the buttons. It has no control and no size settings, so its width
    ' follows the library's defaults for a ViewCell.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())

    ' The content section sets no height, so its sizing is the ViewSection default, unlike the
    ' header's absolute 118.
    sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection())
    sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
    ' GetMainPanel is invoked here, not passed as a delegate, because VB calls a parameterless
    ' function written without parentheses. The tab therefore receives a fully built Panel, and
    ' every Main tab control is placed in layout during CreateScreen.
    Me._cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
    ' The content column gets one row with one cell that holds the tab dock control. Neither the
    ' row nor the cell sets a size, so both take the library defaults.
    sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Tabs.TabDock}}})

    ' Gives the outer panel the library's SCREEN_PANEL Id, alongside the HEADER_PANEL and
    ' CONTENT_PANEL Ids already set on the two columns.
    Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Builds the Main tab body: one full-height section with three columns (600 fixed, 520 fixed,
  ''' then a percent filler) and a 35-high bottom section for Cancel and Save. Each field row pairs
  ''' a fixed-width label cell with a percent-width control cell. Both use a bottom padding of 6,
  ''' which leaves 23 of each 29-pixel row for the control itself.
  ''' </summary>
  Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
    Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
    ' This section's height is 100 percent, so it takes whatever height the 35-high bottom section
    ' leaves.
    sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
    ' The left column is fixed at 600, and its padding of 10 on each side leaves 580 inside. A
    ' single-field row with a 150-wide label therefore leaves 430 for the field cell.
    sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
    'machine details panel 
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' The serial number pair shares a row with the order number pair, and its left padding of 15
    ' separates the two pairs. The two percent field cells split what the fixed cells leave: 580 -
    ' 150 - 100 = 330 pixels, divided by the library's percent rule.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineRangeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineRangeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineModelNumberTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineModelNumberTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SaleTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SaleTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' The supplier row adds two fixed cells after the selector, 37 and 60 wide, each with left
    ' padding 6. The selector cell gets 580 - 150 - 37 - 60 = 333 of the column's inner width.
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_EditSupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(6, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineControlSystemIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MachineControlSystemIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MazakPOTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MazakPOTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' This is the only percent-height row in the left column, so the specification details box
    ' stretches into whatever height is left. The eleven fixed rows first need 11 × 29 = 319
    ' pixels, plus 20 of column padding, before this row gets any.
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SpecificationDetailsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SpecificationDetailsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyPeriodTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyPeriodTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' This row mirrors the order and serial row: a 150 label, a stretching picker, a 100 label
    ' padded 15 on the left, then a second stretching picker. The two pickers share the same 330
    ' pixels.
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyStartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyStartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyEndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WarrantyEndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultEngineerUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultEngineerUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    'Middle column
    sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 520, .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationPackTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationPackTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    ' In this row the sent-date label is 80 wide with left padding 15 and the picker is a fixed
    ' 100. Only the pack text box stretches, getting 500 - 120 - 80 - 100 = 200.
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationPackSentDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InstallationPackSentDateDatePicker, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCModelTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCModelTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCControlUnitTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NCControlUnitTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OEMNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OEMNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.COANoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.COANoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainASoftwareTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainASoftwareTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainBSoftwareTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainBSoftwareTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LadderTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LadderTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PreviousOwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PreviousOwnerClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TransferDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TransferDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' The third column has percent width and one full-size empty cell with no control. It absorbs
    ' any width beyond the 600 + 520 = 1120 taken by the two fixed columns.
    sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(2).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
    sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

    'Buttons column 
    sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
    ' The bottom strip holds one 30-high row inside its 35-high section. Its leading empty cell
    ' sets no size and comes before the Cancel and Save cells.
    sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn())
    sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
    ' Cancel and Save are each 100 wide with 10 of right padding. Their on-screen order follows
    ' these Add calls, so swapping the calls swaps the buttons.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

    ' The minimum scroll size is 1150 by 447. The width covers the 1120 of the two fixed columns
    ' plus 30 for the filler column. The height covers the left column's 319 of fixed rows and 20
    ' of padding plus the 35 bottom section, 374 in all, which leaves 73 for the stretching
    ' specification row. With AutoScroll on, a smaller area shows scrollbars instead of shrinking
    ' the layout below that size.
    Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
  End Function

End Class
End Namespace
