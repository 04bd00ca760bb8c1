Imports CloudStreet.WinForms.Layout.Views

Namespace Contact.Editor

    ''' <summary>
    ''' Lays out the contact editor from the controls held in the configuration's Fields: a header,
    ''' the contact's details beside its flags, the notes, and the button bar.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' The configuration whose Fields supply every control placed here. Apart from layout
        ''' objects, the view creates only the separator in the button bar.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only the configuration is stored here. Fields is read when the screen is built, not at
        ''' construction.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two stacked sections: a fixed 88-pixel header and the content below it. In the
        ''' header, two 32-pixel rows plus 10 pixels of padding top and bottom take 84 of the 88
        ''' pixels.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header column carries the HEADER_PANEL id and takes its colours from the
            ' application settings.
            sections(0).AddViewColumn(New ViewColumn() With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Unlike the header, the content section is given no height type or height.
            sections.Add(New ViewSection()) 'CONTENT
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The whole main panel goes into one cell with 5 pixels of padding each side. Each
            ' CreateScreen call builds a new panel tree around the same Fields controls.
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
        ''' Ten 29-pixel rows of details beside the six flags (310 with padding), the notes, then
        ''' the button bar.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' Every control in the panel comes from this one Fields instance.
            Dim f = _cfg.Fields
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 310}
            }
            ' The details column is a fixed 420 pixels wide. After 20 pixels of side padding, the
            ' 400 left give each 120-pixel caption a control 280 pixels wide.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 420, .Padding = New Padding(10, 10, 10, 10)})
            With sections(0).ViewColumns(0)
                AddRow(.ViewRows, f.TitleIDComboBox_Label, f.TitleIDComboBox, 120)
                AddRow(.ViewRows, f.FirstNameTextBox_Label, f.FirstNameTextBox, 120)
                AddRow(.ViewRows, f.LastNameTextBox_Label, f.LastNameTextBox, 120)
                AddRow(.ViewRows, f.PositionTextBox_Label, f.PositionTextBox, 120)
                AddRow(.ViewRows, f.DepartmentTextBox_Label, f.DepartmentTextBox, 120)
                AddRow(.ViewRows, f.OfficePhoneTextBox_Label, f.OfficePhoneTextBox, 120)
                AddRow(.ViewRows, f.MobilePhoneTextBox_Label, f.MobilePhoneTextBox, 120)
                AddRow(.ViewRows, f.HomePhoneTextBox_Label, f.HomePhoneTextBox, 120)
                AddRow(.ViewRows, f.FaxNoTextBox_Label, f.FaxNoTextBox, 120)
                AddRow(.ViewRows, f.EmailAddressTextBox_Label, f.EmailAddressTextBox, 120)
            End With
            ' The flags column sets no width, unlike the details column. Its captions are wider,
            ' at 150 pixels.
            sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 10, 10, 10)})
            With sections(0).ViewColumns(1)
                AddRow(.ViewRows, f.IsActiveCheckBox_Label, f.IsActiveCheckBox, 150)
                AddRow(.ViewRows, f.IsInstallationContactCheckBox_Label, f.IsInstallationContactCheckBox, 150)
                AddRow(.ViewRows, f.IsInvoiceContactCheckBox_Label, f.IsInvoiceContactCheckBox, 150)
                AddRow(.ViewRows, f.IsKeyContactCheckBox_Label, f.IsKeyContactCheckBox, 150)
                AddRow(.ViewRows, f.IsSalesContactCheckBox_Label, f.IsSalesContactCheckBox, 150)
                AddRow(.ViewRows, f.IsTechnicalContactCheckBox_Label, f.IsTechnicalContactCheckBox, 150)
            End With

            ' The notes take one 90-pixel row. Its 10-pixel left padding and 120-pixel caption
            ' match the details column, so the Notes caption lines up with the captions above it.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 90})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 0)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 90})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = f.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = f.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The button bar is 55 pixels: a 5-pixel separator row, a 40-pixel button row and 10
            ' pixels of bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(2).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no width set comes first. It is followed by Delete, Cancel and
            ' Save, each 100 pixels wide.
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is the last cell, so it has no right padding, while the buttons before it keep
            ' a 10-pixel gap.
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = f.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A 29-pixel row: the caption, then the control.
        ''' </summary>
        Private Sub AddRow(rows As List(Of ViewRow), label As Control, box As Control, labelWidth As Integer)
            ' With 6 pixels of bottom padding, each 29-pixel row leaves 23 pixels for its caption
            ' and control.
            Dim row As New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            row.ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = labelWidth, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell() With {.Control = box, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Rows are appended in call order, so the order of the AddRow calls is the
            ' top-to-bottom order on screen.
            rows.Add(row)
        End Sub

    End Class

End Namespace
