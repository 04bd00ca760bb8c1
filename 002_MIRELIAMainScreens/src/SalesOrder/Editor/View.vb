Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace SalesOrder.Editor
    ''' <summary>
    ''' Lays out the "Add Order" dialog: the header, the client (with its "&gt;&gt;" selector) and the
    ''' order type, then Close and Save.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Supplies the controls placed in the layout. Its Fields are read only when CreateScreen
        ''' and GetMainPanel run.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the dialog as two stacked sections: an 88 px header, and a content section with
        ''' no height set whose single cell holds the panel from GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 88
                }
            }
            ' The 88 px header holds two 32 px label rows inside 10 px padding: 10 + 32 + 32 + 10
            ' = 84, leaving 4 px spare.
            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Rows are reached by index straight after AddViewRow, so ViewRows(1) is this row only
            ' because it is added after the title row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections.Add(New ViewSection())
            ' The CONTENT_PANEL Id is the key FindPanelById uses to reach this column.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Two 29 px rows (label, control) inside 10 px padding, then the button bar.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' 78 px is the 10 px top and bottom padding plus the two 29 px rows: 10 + 29 + 29 +
            ' 10.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 78}
            }
            ' The column is fixed at 600 px, which leaves 580 px inside the padding. The 120 px
            ' label and 37 px button cells are fixed, so the 100% selector cell gets 580 - 120 -
            ' 37 = 423 px.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 6 px left padding separates the button from the selector. The 6 px bottom
            ' padding on each cell in these rows leaves 23 px of the 29 px row for the controls.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OrderTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            ' The 37 px right padding equals the selector button's cell width, so the combo box
            ' ends where the selector in the row above ends.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OrderTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 37, 6)})

            ' The 55 px button bar is the 5 px separator row, the 40 px button row and the
            ' column's 10 px bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This empty cell has no width given and sits left of the two fixed 100 px buttons,
            ' pushing them to the right end of the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel's 10 px right padding is the gap before Save. Both buttons have a 10 px top
            ' padding within the 40 px row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)
        End Function
    End Class
End Namespace
