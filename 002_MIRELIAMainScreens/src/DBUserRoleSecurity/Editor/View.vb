Imports CloudStreet.WinForms.Layout.Views

Namespace DBUserRoleSecurity.Editor
    ''' <summary>
    ''' Lays out the role permission editor: the role and security group, read only, and the permission type.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' CreateScreen stacks an 88-pixel header section above a content section. The header holds
        ''' the title and subtitle labels from Fields in two 32-pixel rows, and the content
        ''' section's only cell is the panel from GetMainPanel. GetMainPanel uses AddFieldRow to put
        ''' the three label and input pairs in a 500-pixel column, then adds a strip with a
        ''' separator and the Close and Save buttons. Every control placed comes from Fields, so
        ''' these are the same instances Controller and DataBinder use.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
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
            ' Row 0 holds the title and row 1 the subtitle, and each row is added before its cells
            ' are filled through its index.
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
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' 3 rows of 29 pixels inside 10 pixels of padding.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 107}
            }
            ' The section height fits its rows exactly: 3 rows of 29 plus 10 top and 10 bottom
            ' padding gives 87 + 20 = 107.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            With _cfg.Fields
                ' The call order sets the row order from top to bottom: role, security group, then
                ' permission type.
                AddFieldRow(sections(0).ViewColumns(0), .UserRoleNameTextBox_Label, .UserRoleNameTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .SecurityGroupNameTextBox_Label, .SecurityGroupNameTextBox)
                AddFieldRow(sections(0).ViewColumns(0), .PermissionTypeIDComboBox_Label, .PermissionTypeIDComboBox)
            End With
            ' In the same way, 55 = a 5-pixel separator row + a 40-pixel button row + 10 pixels of
            ' bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell comes first, so Close and Save are the second and third cells of the
            ' row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The 10-pixel right padding on Close is the gap before Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A 29 pixel row: the 150 pixel label, then the input; the 6 pixel bottom padding is the
        ''' gap between rows.
        ''' </summary>
        Private Sub AddFieldRow(column As ViewColumn, label As Control, input As Control)
            ' A new row is appended and then reached through the last index, so each call fills
            ' only the row it just added, whatever the column already holds.
            column.AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell() With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell() With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End Sub
    End Class
End Namespace
