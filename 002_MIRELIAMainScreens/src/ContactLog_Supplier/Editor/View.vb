' Builds the supplier contact log editor screen as nested layout sections, columns, rows and
' cells. CreateScreen makes the outer screen: a fixed-height header with the title and subtitle
' labels, then a content section holding the panel from GetMainPanel. GetMainPanel places each
' label and input from the configuration's Fields in one row, with the Complete button beside the
' completed date. Its footer holds a separator and the Delete, Cancel and Save buttons. The panel
' ids set here, such as CONTENT_PANEL, are the keys that FindPanelById and GetLayoutPanel look
' panels up by in the list screen's configuration.
Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Lays out the supplier contact log editor from the controls held in the configuration's Fields. Only the
    ''' separator is created here, so every screen built from one configuration shares the same
    ''' control instances.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' The only state the view keeps. Every control except the separator is read from its
        ''' Fields each time a screen is built.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is only stored here. Fields is first read when CreateScreen runs, so
        ''' the fields need to exist by then and not at construction.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a new layout tree on each call. Because the controls come from the shared
        ''' Fields, building twice places the same control objects in both trees.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' The header section is a fixed 88 pixels high. Its two 32-pixel rows plus 10 top and
            ' 10 bottom padding take 84 of those pixels.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' HEADER_PANEL is the id the header is found by. Its colours come from the
            ' application-wide settings, so the header follows the app colour rather than anything
            ' on this screen.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Each row is added first and then addressed by index, ViewRows(0) here and
            ' ViewRows(1) below. This works because each AddViewRow call lands at the next index.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section is given no size type or height, unlike the header. The main
            ' panel is placed inside it with 5 pixels of padding on the left and right.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection()) 'CONTENT
            ' CONTENT_PANEL is the id that other code looks up to find the content area, for
            ' example to hide it or to move focus within it.
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is called while this cell is built, so each CreateScreen also builds a
            ' fresh main panel around the same field controls.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                    New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            ' The second constructor argument is passed as Nothing. SCREEN_PANEL is the id given
            ' to the outermost panel of the screen.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(
                sections,
                Nothing
            ) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function

        ''' <summary>
        ''' Builds a two-section panel: a fixed-height form area, and a 55-pixel footer with the
        ''' buttons. The footer height is the 5-pixel separator row plus the 40-pixel button row
        ''' plus the column's 10 pixels of bottom padding.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' The 397 matches the rows: eight rows of 29 and the notes row of 145, plus 10 top and 10
            ' bottom padding. Changing a row height means changing this value as well.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
                New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 397}
            }

            ' The form column is a fixed 600 pixels wide with 10 pixels of padding on each side,
            ' which leaves 580 for the cells. A label takes 150 of that and its field gets the
            ' Percent cell.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            ' Each of these rows is 29 pixels high. The 6 pixels of bottom padding on its cells
            ' leave 23 pixels for the control itself.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Labels are a fixed 150 pixels wide in every row, so each field starts at the same
            ' horizontal offset.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Rows are addressed by index right after they are added. Putting a new row in the
            ' middle means shifting every later ViewRows index and the 397 section height
            ' together.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SubjectTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SubjectTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The notes row is 145 pixels high instead of 29, to give the notes box several lines.
            ' It is the one row that breaks the 29-pixel pattern in the 397 total.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionPriorityIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionPriorityIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This row has three cells instead of two. The picker shares the 580 pixels with the
            ' 150-pixel label and the 100-pixel button, which carries its own 10-pixel left gap.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The Complete button fills in the completed date and user beside them.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_CompleteContactLogButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(10, 0, 0, 6)})

            ' This is the ninth row, ViewRows(8). It is the last one counted in the section
            ' height.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is a separate section, so its height does not count toward the 397-pixel
            ' form area.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' This column has 5 pixels of padding at the sides and 10 at the bottom. That bottom
            ' padding is part of the 55-pixel footer height.
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is the only control this view creates itself. A new one is made on
            ' every build, unlike the shared field controls.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})

            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no width or size type leads the button row. It is the only cell
            ' in that row without a size.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
            ' The order of the cells sets the left-to-right order: Delete, Cancel, then Save.
            ' Delete and Cancel have 10 pixels of right padding between them, and Save, the last
            ' cell, has none.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Both trailing constructor arguments are Nothing. The caller places the returned
            ' panel in the content section.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(
                sections,
                Nothing,
                Nothing
            )
        End Function

    End Class

End Namespace
