Namespace EventLog.Editor

    ''' <summary>
    ''' Lays out the dialog: the coloured header, then one row a field (its label on the left), then
    ''' the buttons.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Every control placed here comes from this configuration's Fields; the only controls the
        ''' view creates itself are the button section's separator and an empty cell.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no control is read until CreateScreen runs, so Fields
        ''' must be filled before the screen is built.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the screen as two stacked sections: section 0 is the fixed header and section 1
        ''' holds the panel from GetMainPanel. The sections list is indexed by the order of Add, so
        ''' sections(0) and sections(1) hold only while sections are added in this order.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' The header is 88 pixels high; its two 32-pixel rows plus 10-pixel top and bottom
            ' padding take 84 of them.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV,
            ' so it follows the application colour rather than a fixed one.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' ViewRows(0) here means the row just added: each AddViewRow must come before the
            ' ViewCells.Add that indexes it, or the index points at a row that does not yet exist.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The second header row holds the subtitle; both header labels span the full width as
            ' 100-percent cells.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' No height type is set on the content section, so its height comes from the layout
            ' library's default, unlike the header's absolute 88.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' One row with one cell: the whole field-and-button panel sits inside 5 pixels of
            ' horizontal padding.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                    New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            ' The returned panel carries the SCREEN_PANEL id; with HEADER_PANEL and CONTENT_PANEL,
            ' these are the three ids this view sets at screen level.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the dialog body: section 0 is the label-and-field grid, section 1 the separator
        ''' and the Cancel and Save buttons. Every field row repeats one pattern: an AddViewRow,
        ''' then a 150-pixel label cell and a 100-percent field cell, both with 6 pixels of bottom
        ''' padding.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' 493 for the rows plus 10 top and 10 bottom padding.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 513}
            }

            ' The column is a fixed 760 pixels; after its 10-pixel side padding 740 remain, of
            ' which each label takes 150, leaving 590 for the field if percent cells share what
            ' absolute cells leave, as in a WinForms TableLayoutPanel.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 760, .Padding = New Padding(10, 10, 10, 10)})

            ' A 29-pixel row less the 6-pixel bottom padding leaves 23 pixels for each single-line
            ' control, so the gap between rows comes from the padding rather than from the
            ' controls.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Row indices in ViewRows follow the order of the AddViewRow calls; inserting a field
            ' row in the middle means shifting every later index by one, up to ViewRows(10).
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EventStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EventStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EventTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EventTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StartDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StartDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EndDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EndDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ScheduleNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ScheduleNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SchedulerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SchedulerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.RequestedByNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.RequestedByNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The parameter text row is 58 pixels, twice a standard row, so its control gets 52
            ' pixels after padding.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 58})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ParameterTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ParameterTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 87 pixels, three standard rows, leaving 81 for the error message control.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 87})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobErrorMessageTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobErrorMessageTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 116 pixels, four standard rows, the tallest field; changing any row height here also
            ' needs the 513 section height changed, or the rows and the section stop matching.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 116})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 pixels: the 5-pixel separator row and the 40-pixel button row make 45, and the
            ' column's 10-pixel bottom padding makes up the rest.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The only cell in this row holds a separator created here rather than one taken from
            ' Fields.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no size set comes first, before the two fixed 100-pixel button
            ' cells; Cancel is added before Save, so it sits to Save's left.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
            ' Cancel's 10-pixel right padding is what separates it from Save; both buttons are
            ' pushed 10 pixels down inside the 40-pixel row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Both extra constructor arguments are passed as Nothing, as in CreateScreen's
            ' LayoutPanel call.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

    End Class

End Namespace
