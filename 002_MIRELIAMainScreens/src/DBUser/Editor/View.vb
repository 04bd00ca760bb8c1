Imports CloudStreet.WinForms.Layout.Views

Namespace DBUser.Editor
    ''' <summary>
    ''' Lays out the user editor from the controls held in the configuration's Fields: a label and
    ''' its input on each row, then the Delete, Close and Save buttons.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Configuration that supplies the controls; the view places them but creates none of the
        ''' labels, inputs or buttons itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Builds two stacked sections: an 88-pixel header, and a content section that holds the
        ''' form from GetMainPanel, padded 5 pixels left and right.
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
            ' Two 32-pixel rows plus 10 pixels of padding top and bottom take 84 of the header's
            ' 88 pixels.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' ViewRows(0) and ViewRows(1) are addressed by index, so they depend on the two
            ' AddViewRow calls running in this order.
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
            ' The returned panel and its header and content columns carry the framework's
            ' SCREEN_PANEL, HEADER_PANEL and CONTENT_PANEL ids, which are what panel lookups by id
            ' use once the screen is shown.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Ten rows of 29 pixels inside 10 pixels of padding make the 310 of the form area.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 310}
            }
            ' A fixed 600-pixel column with 10 pixels of padding on each side leaves 580 pixels
            ' for each row's 150-pixel label and its input.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            With _cfg.Fields
                ' Rows appear top to bottom in call order; adding or removing a field here also
                ' changes the 310-pixel height needed, at 29 pixels per row.
                AddFieldRow(sections(0).ViewColumns(0), .UserNameTextBox_Label, .UserNameTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .DisplayNameTextBox_Label, .DisplayNameTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .UserInitialsTextBox_Label, .UserInitialsTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .EmailAddressTextBox_Label, .EmailAddressTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .OfficePhoneTextBox_Label, .OfficePhoneTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .RegionIDComboBox_Label, .RegionIDComboBox)
                AddFieldRow(sections(0).ViewColumns(0), .UserRoleIDComboBox_Label, .UserRoleIDComboBox)
                AddFieldRow(sections(0).ViewColumns(0), .IsActiveCheckBox_Label, .IsActiveCheckBox)
                AddFieldRow(sections(0).ViewColumns(0), .IsEngineerCheckBox_Label, .IsEngineerCheckBox)
                AddFieldRow(sections(0).ViewColumns(0), .IsRelationshipContactCheckBox_Label, .IsRelationshipContactCheckBox)
            End With
            ' The button section is 55 pixels: a 5-pixel separator row and a 40-pixel button row,
            ' plus 10 pixels of bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no control or width settings comes first in the button row, ahead
            ' of the three 100-pixel buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is last, so it alone has no 10-pixel right padding, and the gaps fall only
            ' between buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A 29 pixel row: the 150 pixel label, then the input; the 6 pixel bottom padding is the
        ''' gap between rows.
        ''' </summary>
        Private Sub AddFieldRow(column As ViewColumn, label As Control, input As Control)
            column.AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' ViewRows(Count - 1) is the row just added above, so each label and input pair lands
            ' in its own row.
            column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            ' The input's cell has the same 6-pixel bottom padding as its label, so both line up
            ' within the 29-pixel row.
            column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell() With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End Sub
    End Class
End Namespace
