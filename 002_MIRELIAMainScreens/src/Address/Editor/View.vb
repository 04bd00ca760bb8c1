Imports CloudStreet.WinForms.Layout.Views

Namespace Address.Editor

    ''' <summary>
    ''' Lays out the address editor from the controls held in the configuration's Fields: a header,
    ''' the address lines with the postcode's map button, and the button bar.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Only this reference is kept; every control is read from its Fields while CreateScreen
        ''' and GetMainPanel run.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two sections: an 88 px header and a content section given no size settings,
        ''' holding the main panel.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column is tagged HEADER_PANEL and painted in the application colours; its
            ' 10 px padding leaves 68 px for the two 32 px rows.
            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' ViewRows(0) and ViewRows(1) refer to rows by the order AddViewRow added them, so
            ' each row must be added before its cells.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections.Add(New ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The main panel sits in a single cell with 5 px side padding, inside the column
            ' tagged CONTENT_PANEL.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Seven 29-pixel rows inside 10 pixels of padding (223), then the button bar.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 223}
            }
            ' One 500 px column; after 10 px padding on each side, 480 px remain, where each
            ' caption takes 120 px and the text box is sized by percent beside it.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            With sections(0).ViewColumns(0)
                ' Rows appear top to bottom in call order; the section height of 223 assumes
                ' exactly these seven calls, so adding or removing one means changing it.
                AddRow(.ViewRows, _cfg.Fields.Address1TextBox_Label, _cfg.Fields.Address1TextBox)
                ' Passing Nothing still adds the 120 px caption cell, which keeps these boxes
                ' lined up under the first line's box.
                AddRow(.ViewRows, Nothing, _cfg.Fields.Address2TextBox)
                AddRow(.ViewRows, Nothing, _cfg.Fields.Address3TextBox)
                AddRow(.ViewRows, _cfg.Fields.TownTextBox_Label, _cfg.Fields.TownTextBox)
                AddRow(.ViewRows, _cfg.Fields.CountyTextBox_Label, _cfg.Fields.CountyTextBox)
                ' The postcode row is the only one given a third cell.
                AddRow(.ViewRows, _cfg.Fields.PostcodeTextBox_Label, _cfg.Fields.PostcodeTextBox, _cfg.Fields.Main_ExtPostcodeMapButton)
                AddRow(.ViewRows, _cfg.Fields.CountryTextBox_Label, _cfg.Fields.CountryTextBox)
            End With

            ' Button bar: a 5 px separator row plus a 40 px button row plus 10 px bottom padding
            ' make exactly its 55 px.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty leading cell, then Cancel and Save as the last two 100 px cells; Cancel's
            ' 10 px right padding spaces the pair.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A 29-pixel row: a 120-pixel caption (empty for the address's second and third lines),
        ''' the text box, and the map button beside the postcode.
        ''' </summary>
        Private Sub AddRow(rows As List(Of ViewRow), label As Control, box As Control, Optional button As Control = Nothing)
            ' Every cell in the row takes 6 px of bottom padding, so caption, box and button line
            ' up along the bottom.
            Dim row As New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            row.ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell() With {.Control = box, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Only the postcode call in GetMainPanel supplies a button; its 5 px left padding
            ' separates it from the box.
            If button IsNot Nothing Then
                row.ViewCells.Add(New ViewCell() With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(5, 0, 0, 6)})
            End If
            rows.Add(row)
        End Sub

    End Class

End Namespace
