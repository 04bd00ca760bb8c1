Imports CloudStreet.WinForms.Layout.Views

Namespace ContactLog_Client.Editor

    ''' <summary>
    ''' Lays out the contact log editor from the controls held in the configuration's Fields: a
    ''' header, the entry's fields with the Complete button beside the completion, and the button bar.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Supplies every control placed in the layout through its Fields. The only control this
        ''' class creates itself is the separator.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two sections. The first is a fixed 88-pixel header: two 32-pixel rows plus 10
        ''' pixels of top and bottom padding use 84 of it. The second holds a single cell with the
        ''' main panel and 5 pixels of side padding.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Rows are reached by index, so ViewRows(0) and ViewRows(1) mean the rows in the order
            ' AddViewRow added them. Reordering these calls moves the title and subtitle.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections.Add(New ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            ' Tags the root panel with SCREEN_PANEL, next to HEADER_PANEL and CONTENT_PANEL on the
            ' inner columns.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Eight 29-pixel rows and the 110-pixel notes inside 10 pixels of padding (362), then the
        ''' button bar.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim f = _cfg.Fields
            ' The 362 pixels must match the rows below: 8 × 29 + 110 + 20 = 362. Adding a row or
            ' changing a height means updating this number, or the rows will not fit the section.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 362}
            }
            ' In each row the caption takes a fixed 120 pixels and the control takes the rest of
            ' this 600-pixel column.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            With sections(0).ViewColumns(0)
                AddRow(.ViewRows, f.ClientNameTextBox_Label, f.ClientNameTextBox)
                AddRow(.ViewRows, f.ContactIDComboBox_Label, f.ContactIDComboBox)
                AddRow(.ViewRows, f.SubjectTextBox_Label, f.SubjectTextBox)
                AddRow(.ViewRows, f.NotesTextBox_Label, f.NotesTextBox)
                ' ViewRows(3) is the notes row only because it is the fourth AddRow call.
                ' Inserting or moving a row above it gives the 110-pixel height to the wrong row.
                .ViewRows(3).Height = 110
                AddRow(.ViewRows, f.ActionDateDatePicker_Label, f.ActionDateDatePicker)
                AddRow(.ViewRows, f.ActionByUIDComboBox_Label, f.ActionByUIDComboBox)
                AddRow(.ViewRows, f.ActionPriorityIDComboBox_Label, f.ActionPriorityIDComboBox)
                ' Only this row passes a button. Its 90-pixel cell comes out of the space the
                ' date-time picker would otherwise take.
                AddRow(.ViewRows, f.CompletedDateTimeDateTimePicker_Label, f.CompletedDateTimeDateTimePicker, f.Main_CompleteContactLogButton)
                AddRow(.ViewRows, f.CompletedByUIDComboBox_Label, f.CompletedByUIDComboBox)
            End With

            ' The button bar height is 5 (separator row) + 40 (button row) + 10 (bottom padding) =
            ' 55.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell without a set width comes first, followed by Delete, Cancel and Save
            ' at 100 pixels each. Save, being last, has no right padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A 29-pixel row: a 120-pixel caption, the control, and the Complete button beside the
        ''' completion.
        ''' </summary>
        Private Sub AddRow(rows As List(Of ViewRow), label As Control, box As Control, Optional button As Control = Nothing)
            ' Every cell in the row keeps 6 pixels of bottom padding, spacing the 29-pixel rows
            ' apart. Without a button the row has just the caption and the control.
            Dim row As New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            row.ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell() With {.Control = box, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            If button IsNot Nothing Then
                row.ViewCells.Add(New ViewCell() With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(5, 0, 0, 6)})
            End If
            rows.Add(row)
        End Sub

    End Class

End Namespace
