Namespace Supplier.Selector

    ''' <summary>
    ''' Lays out the supplier selector dialog: the header, the search box over the grid, and the
    ''' Clear and Cancel buttons below.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' The shared configuration; every cell in CreateScreen takes its control straight from its
        ''' Fields, so Fields must already hold those controls when CreateScreen runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no control is read or placed until CreateScreen is
        ''' called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds three stacked sections: a fixed 88 px header, a content section with no height
        ''' set, and a fixed 55 px button bar. It then wraps them in the screen panel. Each section
        ''' gets exactly one column, so every row and cell below is reached through ViewColumns(0).
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column's 10-pixel padding plus two 32-pixel rows take 84 of the section's
            ' 88 pixels.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' The title label fills the first 32 px row and the subtitle the second; each cell
            ' takes 100 percent of its row's width.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' No height is set on this section, unlike the 88 px header and 55 px bar around it.
            ' Its column has 10 px of padding on the left, top and right but none at the bottom,
            ' so the content runs straight down to the button section.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL, .Padding = New Padding(10, 10, 10, 0)})

            ' The search box comes first, so SelectFirstControl puts the focus in it.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The caption is fixed at 70 px and the search box is sized by percent in the same
            ' row. Both keep 6 px of bottom padding, which leaves them 23 px of the 29 px row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This is the only Percent-height row in the content column, so the grid's row is the
            ' one sized against what the fixed 29 px search row leaves.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The 55 is the 5-pixel separator row plus the 40-pixel button row plus the column's
            ' 10-pixel bottom padding.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Padding is 5 px on the left, 15 px on the right and 10 px at the bottom; the bottom
            ' 10 is part of the 55 px section height.
            sections(2).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 15, 10)})

            sections(2).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})

            sections(2).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' The leading cell carries no control and no width type, and it comes before the two
            ' fixed 100 px buttons. Clear has 10 px of right padding to part it from Cancel, and
            ' Cancel has none. Both have 10 px of top padding inside the 40 px row.
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Nothing is passed as the panel's second argument. The Id marks the result as the
            ' screen panel.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(
                sections,
                Nothing
            ) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function

    End Class

End Namespace
