' Builds the layout tree for a sales order line editing screen out of controls taken from the
' injected configuration. CreateScreen stacks a fixed-height header section, holding title and
' subtitle labels, above a content section whose single cell holds the panel that GetMainPanel
' returns. GetMainPanel lays out nine label and input rows in a 600-wide column, then a footer
' with a separator and Delete, Cancel and Save buttons. Apart from the separator, every control is
' read from _cfg.Fields at build time rather than created here. Rows and cells are reached by
' index right after they are added, so the order of the AddViewRow and ViewCells.Add calls sets
' both screen position and the indexes used later.
Imports CloudStreet
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Views
Namespace SalesOrderLine.Editor
Public Class View
    ''' <summary>
    ''' Source of every input control, label and button placed in the layout; it is kept for the
    ''' view's lifetime and read only when CreateScreen runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The configuration is stored unchecked; a Nothing value shows up only when CreateScreen first
    ''' dereferences _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Builds a new LayoutPanel tree on each call, but the controls come from the same _cfg.Fields,
    ''' so two calls put the same control instances into two layouts.
    ''' </summary>
    Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel
#Region "Main Panel (Top)"
        ' Section 0 is the 88-high header: two 32-high rows take 64, and the column's 10 top and
        ' 10 bottom padding bring that to 84, which fits within 88.
        Dim MainPanelSections As New List(Of ViewSection) From
        {
            New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }
        }
        ' The header column gets the HEADER_PANEL id and MAINFORMSV colours. Later calls reach it
        ' as ViewColumns.Item(0), so it has to be the first column added to this section.
        MainPanelSections(0).AddViewColumn(New ViewColumn() With {
        .Id = WinForms.Constants.View.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10)})
        MainPanelSections(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
        ' Item(0) is the row added just above. The title cell is set to 100 percent so it spans
        ' the row.
        MainPanelSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100})

        MainPanelSections(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
        MainPanelSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100})

        ' The content section sets no HeightSizeType or Height. Unlike the fixed header, its size
        ' is left to ViewSection's own defaults.
        MainPanelSections.Add(New ViewSection())
        MainPanelSections.Item(1).AddViewColumn(New ViewColumn() With {.Id = WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel is called here, once per CreateScreen call; its panel gets 5 pixels of
        ' padding on the left and right.
        MainPanelSections.Item(1).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
                  .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}
                  }})
#End Region

        ' The sections list becomes the top-level layout, tagged with the SCREEN_PANEL id.
        Return New WinForms.Layout.Panels.LayoutPanel(MainPanelSections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the editing body: section 0 holds the form rows and section 1 holds the separator and
    ''' the action buttons. The panel is returned to CreateScreen, which places it in the content
    ''' cell.
    ''' </summary>
    Private Function GetMainPanel() As WinForms.Layout.Panels.Panel

        ' The height of 281 equals nine rows of 29 (261) plus the column's 10 top and 10 bottom
        ' padding. Adding or removing a row means changing this value by 29.
        Dim _mainDataPanelSections As New List(Of ViewSection) From
        {
          New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 281
                }
        }

        ' With 10 padding on each side, the 600-wide column leaves 580 pixels for cells in each
        ' row.
        _mainDataPanelSections.Item(0).AddViewColumn(New ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 600,
            .Padding = New Padding(10, 10, 10, 10)
        })

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 29
        })
        ' Every label cell is 150 absolute with 6 bottom padding. The padding leaves 23 of each
        ' 29-high row for the control and gives the gap between rows.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MachineIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        ' The input cell is the only percent-sized cell in this row. It shares the row with the
        ' fixed 150 label, so it gets what is left of the 580 inner width.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MachineIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
        })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.PartIDSelector_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.PartIDSelector,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})
        ' The fixed cells in this row total 150 + 37 + 100 = 287, which leaves the percent-sized
        ' selector about 293 of the 580. The 6 left padding separates each button from the cell
        ' before it.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.PartIDSelector_Button,
            .WidthSizeType = SizeType.Absolute,
            .Width = 37,
            .Padding = New Padding(6, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.Main_EditPartButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(6, 0, 0, 6)})

        ' Each new row is then read back by position: rows 0 to 8 follow the order of these
        ' AddViewRow calls. Inserting a row in the middle shifts every index after it.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
        })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierIDSelector_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierIDSelector,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        ' The supplier row has the same shape as the part row, minus the edit button, so its
        ' selector is 100 wider.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierIDSelector_Button,
            .WidthSizeType = SizeType.Absolute,
            .Width = 37,
            .Padding = New Padding(6, 0, 0, 6)})

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 29
       })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.QuantityTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.QuantityTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        ' The four price rows and the quantity row are all plain label and text box pairs. The
        ' only difference between them is which control from _cfg.Fields is placed.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 29
       })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierUnitPriceTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierUnitPriceTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 29
       })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierLinePriceTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SupplierLinePriceTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29
               })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.CustomerUnitPriceTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.CustomerUnitPriceTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 29
           })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.CustomerLinePriceTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.CustomerLinePriceTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        ' This ninth row, index 8, is the last one counted in section 0's 281 height.
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 29
           })
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.DeliveryOptionIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)})
        _mainDataPanelSections.Item(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.DeliveryOptionIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)})

        ' The footer height of 55 is a 5-high separator row, plus a 40-high button row, plus the
        ' column's 10 bottom padding.
        _mainDataPanelSections.Add(New ViewSection() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 55
        })
        _mainDataPanelSections.Item(1).AddViewColumn(New ViewColumn() With {
           .Padding = New Padding(5, 0, 5, 10)
           })
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 5
        })
        ' The separator is the only control this view creates itself, so each call to GetMainPanel
        ' makes a new one.
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell() With {
           .Control = New WinForms.Controls.Separators.Separator()
        })
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).AddViewRow(New ViewRow() With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 40
         })
        ' An empty ViewCell with no size settings comes ahead of the three fixed buttons. The
        ' width it receives decides where along the row the buttons sit.
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell())
        ' The buttons run Delete, Cancel, Save from left to right. Each has 10 top padding, and
        ' all but the last Save cell have 10 right padding to space them apart.
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MainDeleteButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 10, 10, 0)})
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 10, 10, 0)})
        _mainDataPanelSections.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 10, 0, 0)})

        ' This is wrapped in a Panel rather than a LayoutPanel, and no Id is set; the caller
        ' embeds it as a cell control instead of using it as the screen root.
        Dim _mainPanel = New WinForms.Layout.Panels.Panel(_mainDataPanelSections)

        Return _mainPanel

    End Function

End Class
End Namespace
