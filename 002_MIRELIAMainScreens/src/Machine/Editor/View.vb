' Builds the editor's screen layout from nested sections, columns, rows and cells, placing the
' controls that the configuration's Fields object created. CreateScreen makes an 88-pixel header
' with two 32-pixel label rows, then a content section whose single cell holds the panel from
' GetMainPanel, and wraps both in a LayoutPanel tagged as the screen panel. GetMainPanel lays out
' the destination-client row and a bottom bar with a separator and the Close and Save buttons. The
' cells read the Fields properties when they are built, so those controls must already exist
' before CreateScreen runs.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Machine.Editor
    Public Class View
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds fresh sections and calls GetMainPanel once, so the result is a new
        ''' panel tree every time. In the header, 10 pixels of padding above and below plus two
        ''' 32-pixel rows make 84 pixels, which fits inside the section's 88.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            'HEADER
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 88
                }
            }
            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Rows are indexed in the order AddViewRow adds them, so each row must be added before
            ' cells go into ViewRows(n).
            sections(0).ViewColumns(0).AddViewRow((New ViewRow() With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 32
            }))
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow((New ViewRow() With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 32
            }))
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                                                {
                                                                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                                .Width = 100
                                                                })
            ' The content section gets no height settings, unlike the fixed-height header.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})


            sections(1).ViewColumns(0).AddViewRow(
            New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            })

            'FORM
            Dim layoutPanel = New LayoutPanel(sections) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }

            Return layoutPanel
        End Function

        ''' <summary>
        ''' The selector section is exactly 49 pixels: 10 of top padding, a 29-pixel row and 10 of
        ''' bottom padding. Inside the 600-pixel column less its 20 pixels of side padding, the text
        ''' box's 100 percent takes what the two fixed cells leave, about 580 - 100 - 37 = 443
        ''' pixels.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 49
                }
            }

            sections(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })

            sections(0).ViewColumns(0).AddViewRow((New ViewRow() With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 29
            }))
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() _
                            With {.Control = _cfg.Fields.ToClientIDSelector_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() _
                            With {.Control = _cfg.Fields.ToClientIDSelector, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Left padding of 6 separates the button from the text box, and the bottom padding of
            ' 6 on all three cells keeps them aligned.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() _
                   With {.Control = _cfg.Fields.ToClientIDSelector_Button, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
            ' 10 pixels of bottom padding.
            sections.Add(New ViewSection() With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 55
            })
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 5
            })
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                                                                         .Height = 40})
            ' This empty cell, placed before the two 100-pixel buttons, acts as a spacer so that
            ' Close and Save sit at the right end.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Top padding of 10 in the 40-pixel row leaves 30 pixels for the 29-pixel buttons, and
            ' Close's right padding of 10 keeps it apart from Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)
        End Function
    End Class
End Namespace
