Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Action.List
''' <summary>
''' Lays out the Internal Tasks list: a fixed header, then the filter panel (expanded or collapsed)
''' beside a tab dock whose only tab holds the grid and the two Add Contact Log buttons.
''' </summary>
Public Class View

    ''' <summary>
    ''' Every builder method reads its controls from this configuration's Fields, so CreateScreen,
    ''' GetFilterPanel, GetFilterRows and GetGridPanel all place the same control instances that the
    ''' configuration owns.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The configuration's fields are read when CreateScreen runs, not here.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The grid tab is only added to the tab dock inside CreateScreen, so calling this before
    ''' CreateScreen asks the dock to select a tab it does not yet hold.
    ''' </summary>
    Public Sub Initialise()
        ' TAB_GRID is the same key used when the tab is registered in CreateScreen; changing one
        ' without the other breaks the selection.
        _cfg.Fields.Tabs.SelectTab(TAB_GRID)
    End Sub

    ''' <summary>
    ''' Builds two stacked sections, a fixed-height header and a body of three side-by-side columns,
    ''' and wraps them in one LayoutPanel tagged as the screen panel.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The three header rows take 32 + 32 + 29 = 93 px inside 20 px of padding.
        Const HEADERHEIGHT As Integer = 92

        ' The header section is Absolute at 92 + 26 = 118 px, so it keeps that height whatever the
        ' window size.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = HEADERHEIGHT + 26}}

        ' The single header column carries the application colours and 10 px padding on every side
        ' around its three rows.
        With sections(0)
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                           .BackColor = MAINFORMSV.ApplicationColor,
                           .ForeColor = MAINFORMSV.ForeColor,
                           .Padding = New Padding(10, 10, 10, 10)})

            ' In the first row the title cell takes 100 percent of whatever the 300 px user-info
            ' cell leaves.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 32})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                      .Width = 300})

            ' Rows are read back by index, so ViewRows(1) and ViewRows(2) below depend on the rows
            ' being added in this order.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100})

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 29})
            ' An empty cell fills the third, 29 px row, so the header keeps its height without
            ' showing a control there.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        End With

        ' The body section gets no explicit height, unlike the header.
        sections.Add(New ViewSection())
        With sections(1)
            ' Collapsing sets the expanded column's width to 0 and shows the collapsed strip, so
            ' both columns need Absolute widths.
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                           .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                           .Width = 280,
                           .BackColor = MAINFORMSV.ApplicationColor,
                           .Padding = New Padding(10, 0, 10, 10)})

            ' The collapse button comes first: SelectFirstFilter moves the focus on from it.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 35})
            ' The title label shares the 35 px row with the 40 px collapse button and takes the
            ' width the button leaves.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.FilterPanelExpandedFilterLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                      .Width = 40,
                                                      .Padding = New Padding(0, 0, 0, 6)})

            ' This row has no height set and holds the scrolling filter panel built by
            ' GetFilterPanel.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = GetFilterPanel()}}})

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 35})
            ' An empty leading cell sits before the two 80 px buttons: 280 px less 20 px of column
            ' padding is 260 px, and 260 - 80 - 80 leaves 100 px for it.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.FilterPanelClearButton,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                      .Width = 80,
                                                      .Padding = New Padding(0, 6, 10, 0)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.FilterPanelFilterButton,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                      .Width = 80,
                                                      .Padding = New Padding(0, 6, 0, 0)})

            ' The collapsed strip is 40 px wide, the same width as the collapse button cell.
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                           .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                           .Width = 40,
                           .BackColor = MAINFORMSV.ApplicationColor,
                           .Padding = New Padding(0, 0, 0, 10)})
            .ViewColumns(1).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 35})
            ' The expand button is this column's only cell in its row and has no width set on it.
            .ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.FilterPanelExpandButton,
                                                      .Padding = New Padding(0, 0, 0, 6)})
            ' The collapsed label fills the row under the expand button, which has no height set.
            .ViewColumns(1).AddViewRow(New ViewRow With {
                                       .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel}}})

            ' The content column has no width set, unlike the two filter columns.
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid panel is registered as a tab before the tab dock is placed, so the dock
            ' already holds the grid tab when it enters the layout.
            _cfg.Fields.Tabs.AddTabToTabDock(TAB_GRID, GetGridPanel())

            ' The tab dock is the content column's only cell, so the grid panel appears there
            ' through its tab.
            .ViewColumns(2).AddViewRow(New ViewRow With {
                                       .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = _cfg.Fields.Tabs.TabDock}}})
        End With

        Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' The filters, each a caption row over its control; scrolls when the window is short.
    ''' </summary>
    Private Function GetFilterPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        ' The height counts one filter (1 × (20 caption + 29 control) = 49 px) plus a 40 px
        ' validation row, 89 px in all; adding a filter means raising the multiplier here and in
        ' AutoScrollMinSize below.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 1 * (20 + 29) + 40}}

        With sections(0)
            ' The column gets the FILTER_PANEL id, the same constant family used for the screen's
            ' other panels.
            .AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL})

            ' AddFilterRows adds two rows, indices 0 and 1, which is why the validation row below
            ' is index 2.
            AddFilterRows(.ViewColumns(0), _cfg.Fields.ActionFilterIDFilterComboBox_Label, _cfg.Fields.ActionFilterIDFilterComboBox)

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 40})
            ' ViewRows(2) is only correct while exactly one filter pair has been added above; each
            ' further filter shifts this index by two.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                       .Control = _cfg.Fields.Filter_ValidationLabel})
        End With

        ' AutoScrollMinSize repeats the 89 px section height, so the panel scrolls once it is
        ' shorter than its content or narrower than 240 px.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, MAINFORMSV.ApplicationColor) With {
            .AutoScrollMinSize = New Size(240, 1 * (20 + 29) + 40),
            .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Adds a 20 px caption row and a 29 px row with the filter control.
    ''' </summary>
    Private Sub AddFilterRows(column As ViewColumn, label As Control, filter As Control)
        ' The caption row holds just the label, at an absolute 20 px.
        column.AddViewRow(New ViewRow With {
                          .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                          .Height = 20,
                          .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = label}}})

        ' The 6 px bottom padding leaves 23 px of the 29 px row for the control itself, separating
        ' it from the next caption.
        Dim row As New ViewRow With {
            .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = filter, .Padding = New Padding(0, 0, 0, 6)}}}
        column.AddViewRow(row)
    End Sub

    ''' <summary>
    ''' Builds the tab content: a section filling 100 percent of the height for the grid, then a
    ''' fixed 35 px section for the Add Contact Log buttons.
    ''' </summary>
    Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                .Height = 100}}

        With sections(0)
            ' A 10 px padding on all sides surrounds the grid inside the column.
            .AddViewColumn(New ViewColumn() With {
                           .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                           .Width = 100,
                           .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                                       .Height = 100})
            ' The grid takes the whole row, less 6 px of bottom padding that separates it from the
            ' button bar.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.Grid,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100,
                                                      .Padding = New Padding(0, 0, 0, 6)})
        End With

        ' The button bar section is 35 px tall and holds one 30 px row, leaving 5 px spare.
        sections.Add(New ViewSection With {
                     .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                     .Height = 35})
        sections(1).AddViewColumn(New ViewColumn)
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                              .Height = 30})
        ' An empty leading cell comes before the two buttons, which then take 160 + 160 = 320 px,
        ' each with a 10 px right padding, on the right side of the row.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.AddContactLog_ClientButton,
                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 10, 0)})
        ' The Supplier button is the last cell, so its 10 px right padding is the gap between it
        ' and the edge.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.AddContactLog_SupplierButton,
                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 10, 0)})

        ' Below 600 by 240 px the panel scrolls rather than shrinking the grid further.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With
        {.AutoScrollMinSize = New Size(600, 240),
         .AutoScroll = True}
    End Function

End Class
End Namespace
