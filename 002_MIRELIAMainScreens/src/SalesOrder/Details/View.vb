' Builds the sales order detail screen as a tree of sections, columns, rows and cells, placing
' controls that all come from the configuration's Fields object. CreateScreen stacks a
' fixed-height header of titles and action buttons above a content area, and fills that area with
' a tab dock. The dock holds three panels built by the private Get...Panel methods. Inside each
' panel, rows and columns are reached by position, so the order of the AddViewColumn and
' AddViewRow calls fixes every index used after them. Initialise selects the "Main" tab, which
' exists only once CreateScreen has registered it.
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace SalesOrder.Details
    ''' <summary>
    ''' Creates no controls of its own. Each call builds new section lists around controls already
    ''' held in the shared configuration, and the tab panels are registered on Fields.Tabs.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' The class's only state. Every control placed on the screen, and the tab dock itself, is
        ''' read from its Fields.
        ''' </summary>
        Private _cfg As Configuration
        ''' <summary>
        ''' Stores the configuration as given, without checking it for Nothing. A missing
        ''' configuration therefore only fails later, when Initialise or CreateScreen reads
        ''' _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab registered under the key "Main". That key is added to the dock only in
        ''' CreateScreen, so this call relies on CreateScreen having run first and on both strings
        ''' staying identical.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' Builds the whole screen: a fixed-height header section, then a content section with no
        ''' size set that holds the tab dock. Along the way it builds the three tab panels and
        ''' registers them on Fields.Tabs before the dock is placed in the layout.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section is a fixed 118 pixels high, so the rows added to its single
            ' column below must fit inside that height.
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
           }

            'Header Panel
            viewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Header rows are 32, 32 and 29 pixels, 93 in total, inside the section's 118. Adding
            ' a row or raising a height here means checking that the total still fits the section,
            ' or raising the 118 as well.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The title cell is sized at 100 percent and this label at a fixed 300 pixels. The
            ' user info therefore keeps its width after the title, and the title absorbs changes
            ' in window width.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each action button gets a fixed 160-pixel cell with 10 pixels of right padding,
            ' which gives the gap between neighbours. The five buttons take 800 pixels in all,
            ' whatever the window width.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IssueRequisitionButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IssueQuotationButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell()) 'Buffer

            'Splitter
            viewSections.Add(New ViewSection())

            'Content Panel
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The three panels are built and registered under these keys in this order. Renaming
            ' "Main" here must be mirrored in Initialise, which selects the tab by that exact
            ' string.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Machine", GetMachinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel())

            ' The content section has exactly one column, added above, so ViewColumns(0) is its
            ' only column. The tab dock is placed only after all three tabs have been added to it.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .ViewCells = New List(Of ViewCell) From {
                                                                                              New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' Each level carries its own Id constant from the shared View constants: the screen
            ' panel here, and the header and content columns above.
            Return New LayoutPanel(viewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the Main tab. A full-height section holds four columns (details, summary, notes
        ''' and an empty column), and below it sits a 35-pixel footer with this tab's Cancel and
        ''' Save buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panels.Panel

            ' This first section is sized at 100 percent, so it takes the height left over after
            ' the fixed 35-pixel footer section appended further down.
            Dim innerViewSections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            'Details 
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Details column
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Every details row follows the same pattern: a label in a fixed 150-pixel cell, then
            ' its input at 100 percent. On a 450-pixel column that leaves each input at most 300
            ' pixels. Each cell has 6 pixels of bottom padding inside its 29-pixel row. Rows are
            ' reached by index, so inserting a field means adding its AddViewRow call in sequence
            ' and renumbering every later ViewRows index.
            innerViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RequestedByContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RequestedByContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CustomerOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CustomerOrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsServiceExchangeCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsServiceExchangeCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledExchangeReturnDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScheduledExchangeReturnDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualExchangeReturnDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            ' Twelve rows of 29 pixels (indexes 0 to 11) make the details column 348 pixels tall.
            ' That is the tallest fixed content on this tab.
            innerViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualExchangeReturnDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Summary
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Summary column
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The summary column is 250 pixels wide with 120-pixel labels, leaving at most 130
            ' pixels for each total box. Its six rows take 174 pixels.
            innerViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GoodsTotalTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GoodsTotalTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryTotalTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryTotalTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderTotalTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderTotalTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierPriceTotalTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierPriceTotalTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DiscountPercentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DiscountPercentTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProfitTotalTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProfitTotalTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Notes
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 430, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Notes column
            innerViewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' Both notes rows are sized at 100 percent rather than a fixed 29 pixels. The two
            ' instruction boxes therefore share the section's height between them instead of
            ' sitting in fixed rows.
            innerViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicingInstructionsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicingInstructionsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            innerViewSections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SpecialInstructionsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SpecialInstructionsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Context Menu
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Context Menu column
            innerViewSections(0).ViewColumns(3).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The fourth column takes the width left after the 450, 250 and 430 pixels of fixed
            ' columns. Its one row holds two cells with no control, each at 100 percent, so the
            ' column only reserves empty space.
            innerViewSections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
            innerViewSections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The footer is a fixed 35 pixels holding a single 30-pixel row. It stays below the
            ' full-height section above, because that section is sized by percentage and takes
            ' only the remaining height.
            innerViewSections.Add(New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 35
            })
            innerViewSections(1).AddViewColumn(New ViewColumn)
            innerViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' The blank cell has no size set and comes before the buttons. Cancel and Save follow
            ' it in that order, each a fixed 100 pixels with 10 pixels of right padding.
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell()) 'Buffer
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The fixed columns add up to 1130 pixels (450 + 250 + 430), so the 1150 minimum width
            ' leaves 20 for the empty column. The 447 minimum height covers the 348-pixel details
            ' column plus the 35-pixel footer. With AutoScroll on, a host smaller than this
            ' scrolls rather than squeezing the fixed-width columns.
            Return New Panels.Panel(innerViewSections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Builds the Machine tab in the same shape as the Main tab: two 550-pixel columns and a
        ''' flexible third column, over a 35-pixel footer. The footer holds this tab's own Cancel
        ''' and Save buttons, separate from the Main tab's pair.
        ''' </summary>
        Private Function GetMachinePanel() As Panels.Panel

            Dim innerViewSections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            'Main Details 
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Main Details
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Labels here are 140 pixels wide, 10 less than on the Main tab. The eleven rows of
            ' this column (indexes 0 to 10) take 319 pixels.
            innerViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineRangeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineRangeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineModelIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineModelIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This row holds four cells: the 140-pixel label, the supplier selector at 100
            ' percent, a 37-pixel selector button and an 80-pixel edit button. Both buttons have 6
            ' pixels of left padding to separate them. The fixed cells total 257 pixels, so the
            ' selector gets whatever remains of the 550-pixel column.
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Machine_EditSupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(6, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineControlSystemIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineControlSystemIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MazakPOTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MazakPOTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyPeriodTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyPeriodTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyStartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyStartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The warranty end label and picker share row 8 with the start date, and the 15 pixels
            ' of left padding separate the two pairs. With two 100 percent cells in the row, the
            ' start and end pickers share the width left after the 140 and 80-pixel labels: 550
            ' less 220 leaves at most 330 between them.
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyEndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WarrantyEndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DefaultEngineerUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DefaultEngineerUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryOptionIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryOptionIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Price Details
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Price Details
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The price column goes back to 150-pixel labels. Its inputs line up with each other,
            ' but not with the 140-pixel labels in the column to the left.
            innerViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineCustomerPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineCustomerPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineSupplierPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineSupplierPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineDiscountPercentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineDiscountPercentTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationPackTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationPackTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The sent-date label and picker follow the pack textbox in row 4. Unlike the warranty
            ' row, the picker here is a fixed 100 pixels, so only the textbox stretches. The fixed
            ' cells take 150 + 80 + 100 = 330 pixels, leaving at most 220 of the 550 for the
            ' textbox.
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationPackSentDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InstallationPackSentDateDatePicker, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This row is 100 percent high, so it takes the column height left after the five
            ' 29-pixel rows above (145 pixels). The specification box gets the rest of the tab's
            ' height.
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            innerViewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SpecificationDetailsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SpecificationDetailsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            'Notes
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            'Add rows to Notes column
            innerViewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The third column fills the width left after the two 550-pixel columns. Its one empty
            ' cell reserves space without a control.
            innerViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            innerViewSections.Add(New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 35
            })
            innerViewSections(1).AddViewColumn(New ViewColumn)
            innerViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' Same footer shape as the Main tab: the blank first cell comes before this tab's
            ' Cancel and Save buttons, each a fixed 100 pixels.
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell()) 'Buffer
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MachineSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The fixed columns total 1100 pixels, leaving 50 of the 1150 minimum width for the
            ' third column. The 447 minimum height matches the Main tab and is above the 319
            ' pixels of fixed rows plus the 35-pixel footer.
            Return New Panels.Panel(innerViewSections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Builds the sales order line tab: a 39-pixel toolbar section with the add-line button,
        ''' above a full-height section holding only the line grid. Unlike the other two tabs, it
        ''' has no footer with Cancel and Save buttons.
        ''' </summary>
        Private Function GetSalesOrderLinePanel() As Panels.Panel

            ' Both sections are declared up front here, so innerViewSections(1) already exists
            ' when its column is added. The other two panels instead append their second section
            ' after filling the first.
            Dim innerViewSections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39
                },
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            'Add Context Menu Panel
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            innerViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The button cell is 178 pixels wide inside a 200-pixel column whose left and right
            ' padding total 20. Widening the button past the remaining 180 means widening the
            ' column too.
            innerViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_AddSalesOrderLineButton, .WidthSizeType = SizeType.Absolute, .Width = 178, .Padding = New Padding(0, 0, 0, 6)})
            innerViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            innerViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The second toolbar column takes the remaining width and holds one empty cell. This
            ' keeps the add button at the left end of the toolbar.
            innerViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            'Add Sale Order Line Grid Control
            innerViewSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            innerViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid sits in a 100 percent cell, in a 100 percent row and column, inside the 100
            ' percent section. It therefore takes all the space below the toolbar.
            innerViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The minimum height here is 229 rather than the 447 of the other tabs, so this tab
            ' scrolls vertically only when its host is shorter than 229 pixels. The 1150 minimum
            ' width matches the other two tabs.
            Return New Panels.Panel(innerViewSections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 229), .AutoScroll = True}

        End Function


    End Class

End Namespace
