Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Issue.Editor
    ''' <summary>
    ''' Lays out the Add Issue dialog: the coloured header over the client, machine and title rows,
    ''' with Close and Save beneath.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Configuration whose Fields supply every control this layout places; it is kept so that
        ''' CreateScreen and GetMainPanel can read the controls when the screen is built.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two sections: an 88 px header and a content section with no height set. The
        ''' header needs 10 + 32 + 32 + 10 = 84 px for its padding and two rows, which leaves 4 px
        ''' to spare inside the 88.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column is tagged with the HEADER_PANEL id and takes its back and fore
            ' colours from MAINFORMSV, so it matches the other screens that read the same values.
            sections(0).AddViewColumn(New ViewColumn With {
                                          .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Rows are indexed in the order they are added, so ViewRows(0) is valid only after
            ' this AddViewRow call. Reordering the AddViewRow calls and the index lookups would
            ' raise an index error or put the label in the wrong row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100})

            ' The content section gets no size settings, unlike the fixed 88 px header, so its
            ' height comes from the layout library's defaults.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is called here, so the dialog's fields are laid out only when
            ' CreateScreen runs. The 5 px left and right padding keeps the form off the window
            ' edges.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .ViewCells = New List(Of ViewCell) From {
                                                          New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' Unlike GetMainPanel's plain Panel, the root is a LayoutPanel tagged with
            ' SCREEN_PANEL.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Three 29-pixel rows in a 600-pixel column with 10 pixels of padding: 3 * 29 + 20 = 107.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 107}
            }
            ' A fixed 600 px column leaves 580 px inside its padding. In the client row, the 100
            ' px label and the 37 px button take 137 of that, and the selector cell gets what
            ' remains.
            sections(0).AddViewColumn(New ViewColumn With {
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 600,
                                          .Padding = New Padding(10, 10, 10, 10)})

            With sections(0).ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(LabelCell(_cfg.Fields.ClientIDSelector_Label))
                .ViewRows(0).ViewCells.Add(FieldCell(_cfg.Fields.ClientIDSelector))
                ' The 6 px left padding separates the button from the selector. The 6 px bottom
                ' padding matches LabelCell and FieldCell, so every control in the row ends at the
                ' same height.
                .ViewRows(0).ViewCells.Add(New ViewCell With {
                                               .Control = _cfg.Fields.ClientIDSelector_Button,
                                               .WidthSizeType = SizeType.Absolute,
                                               .Width = 37,
                                               .Padding = New Padding(6, 0, 0, 6)})

                ' Only the client row carries a third, button cell; the machine and title rows
                ' hold just a label and a field.
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(1).ViewCells.Add(LabelCell(_cfg.Fields.MachineIDComboBox_Label))
                .ViewRows(1).ViewCells.Add(FieldCell(_cfg.Fields.MachineIDComboBox))

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(LabelCell(_cfg.Fields.IssueTitleTextBox_Label))
                .ViewRows(2).ViewCells.Add(FieldCell(_cfg.Fields.IssueTitleTextBox))
            End With

            ' 5 for the separator + 40 for the buttons + 10 of bottom padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' The 10 px bottom padding, together with the 5 px separator row and the 40 px button
            ' row, fills the section's 55 px exactly.
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is created here rather than taken from the configuration, so nothing
            ' outside this layout holds a reference to it.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This empty cell holds no control and sits ahead of the two fixed 100 px button
            ' cells, which places Cancel and Save at the right end of the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The 10 px top padding leaves each button 30 px of the 40 px row. The 10 px right
            ' padding is the gap between Cancel and Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.MainCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.MainSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 10, 0, 0)})

            Return New Panel(sections)
        End Function

        ''' <summary>
        ''' Label cells share one fixed 100 px width, so the fields to their right start at the same
        ''' x position in every row.
        ''' </summary>
        Private Shared Function LabelCell(label As Control) As ViewCell
            Return New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
        End Function

        ''' <summary>
        ''' The field takes the row's percent share, so it stretches into whatever width the label
        ''' and any button cell leave.
        ''' </summary>
        Private Shared Function FieldCell(field As Control) As ViewCell
            Return New ViewCell With {.Control = field, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
        End Function

    End Class
End Namespace
