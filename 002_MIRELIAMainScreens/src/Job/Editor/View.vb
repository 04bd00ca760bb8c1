Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Job.Editor

    ''' <summary>
    ''' Lays out the Add New Service Call dialog: client, commencement date, call type and machine, then Close and Save.
    ''' </summary>
    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            ' Every control placed by CreateScreen and GetMainPanel comes from this
            ' configuration's Fields, read at the time those methods run rather than here.
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds a new two-section layout on each call: a fixed 88-pixel header section, then a
        ''' content section holding the form from GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header column's 10-pixel padding plus two 32-pixel rows take 84 of 88 pixels.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
            ' The header is the only column in the first section, with the shared HEADER_PANEL id
            ' and MAINFORMSV colours, the same as the list screen's header.
            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)})
            ' The title and subtitle are reached by index (ViewRows(0), then ViewRows(1)), so each
            ' row must be added before its cell is added to it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section sets no height of its own, unlike the absolute 88-pixel header
            ' above it.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The whole form sits in a single cell of a single row, with 5 pixels of padding on
            ' the left and right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' The form rows, each a 150-pixel caption beside its control, then the button bar.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' 4 rows of 29 pixels plus 10 top and 10 bottom padding.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 4 * 29 + 20}}
            ' The 600-pixel column with 10 pixels of padding on each side leaves 580 pixels per
            ' row: 150 go to each caption, and on the client row 37 more go to the button.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            ' Rows appear top to bottom in call order, and only the client row passes a button,
            ' giving it three cells. The section height above is written as 4 * 29, so a fifth
            ' AddRow call needs that 4 raised, or the new row does not fit the fixed height.
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.ClientIDSelector_Label, _cfg.Fields.ClientIDSelector, _cfg.Fields.ClientIDSelector_Button)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.JobDateDatePicker_Label, _cfg.Fields.JobDateDatePicker)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.JobTypeIDComboBox_Label, _cfg.Fields.JobTypeIDComboBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.MachineIDComboBox_Label, _cfg.Fields.MachineIDComboBox)

            ' 55 = 5 for the separator row + 40 for the button row + 10 of bottom column padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The 5-pixel row holds only a separator line between the form rows and the buttons.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This empty cell carries no control and comes ahead of the two 100-pixel buttons in
            ' the 40-pixel row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel's 10 pixels of right padding make the gap before Save. Both buttons have 10
            ' pixels of top padding, leaving 30 of the row's 40 pixels for each button.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The form is returned as a plain Panel, which CreateScreen places as the control of
            ' its content cell.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)
        End Function

        ''' <summary>
        ''' Adds a 29-pixel row: the caption, the control and, for a selector, its ">>" button.
        ''' </summary>
        Private Sub AddRow(column As ViewColumn, label As Control, input As Control, Optional button As Control = Nothing)
            ' Every form row is a fixed 29 pixels high. The 6-pixel bottom padding on each cell
            ' leaves 23 pixels for the caption, the control and the button.
            Dim row As New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            row.ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell() With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button cell is added only when a button is passed. Its 6-pixel left padding
            ' separates the 37-pixel button from the control.
            If button IsNot Nothing Then
                row.ViewCells.Add(New ViewCell() With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            End If
            ' Rows are appended, so the on-screen order is the order of the AddRow calls.
            column.AddViewRow(row)
        End Sub

    End Class

End Namespace
