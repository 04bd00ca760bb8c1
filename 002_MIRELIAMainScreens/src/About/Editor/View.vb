Namespace About.Editor

    ''' <summary>
    ''' Lays out the dialog: the coloured header, then one row a field (its label on the left), then
    ''' the buttons.
    ''' </summary>
    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two stacked sections: a fixed 88-high header and a content section that holds the
        ''' panel from GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column's Id marks it as the header panel; its colours come from the main
            ' form settings, with padding of 10 on each side.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Two 32-high rows hold the title and the subtitle; with 10 top and 10 bottom padding
            ' they use 84 of the section's 88.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Unlike the header, this section is given no height.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' A single cell holds the main panel, with padding of 5 on the left and the right.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                    New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            ' The whole layout gets the SCREEN_PANEL id, while its columns carry HEADER_PANEL and
            ' CONTENT_PANEL.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the three label-and-box rows, then a separator and the Close button row below
        ''' them.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' 87 for the rows plus 10 top and 10 bottom padding.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 107}
            }

            ' A 500-wide column with padding of 10 on each side leaves 480: each label takes 150,
            ' and its text box takes the rest.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            ' Each row is 29 high; the cells' bottom padding of 6 leaves 23, which is the height
            ' of the text boxes.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ApplicationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ApplicationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProgramVersionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProgramVersionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DatabaseVersionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DatabaseVersionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 is the 5-high separator row plus the 40-high button row plus the column's bottom
            ' padding of 10.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' A separator line between the fields and the buttons.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty first cell sits to the left of the 100-wide Close button.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
            ' A top padding of 10 leaves 30 of the 40-high row for the 29-high button.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The returned panel fills the single cell of the content section.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

    End Class

End Namespace
