' Builds the layout of a screen with a coloured header above a tab dock that holds one "Grid" tab.
' CreateScreen makes a fixed-height header section with title, user info and subtitle labels, and
' a content section holding the tab dock. It calls GetGridPanel to build the grid tab's contents:
' the grid over a strip with Cancel and Save buttons. Every control placed comes from the
' Configuration given to the constructor; the view only arranges them. Initialise selects the
' "Grid" tab, which is added to the dock only inside CreateScreen.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Title.List
Public Class View

    ''' <summary>
    ''' Supplies every control the layout places: the three header labels, the tabs and their dock,
    ''' the grid and the two grid buttons.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the same "Grid" key that CreateScreen passes to AddTabToTabDock; the two
    ''' literals must stay equal.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns a layout panel of two sections: a fixed header and a content section. The content
    ''' section has no size set and holds the tab dock.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The header section is HEADERHEIGHT + 26 = 118 pixels tall. Its three rows take 32 + 32 +
        ' 29 = 93 of that.
        Const HEADERHEIGHT As Integer = 92

        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = HEADERHEIGHT + 26}}

        With sections(0)
            ' The header column uses the shared application colours and 10 pixels of padding on
            ' every side around the three rows.
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                           .BackColor = MAINFORMSV.ApplicationColor,
                           .ForeColor = MAINFORMSV.ForeColor,
                           .Padding = New Padding(10, 10, 10, 10)})

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 32})
            ' In the first row the title cell is sized by percent and the user info cell by 300
            ' absolute pixels.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100})

            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                      .Width = 300})

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100})

            ' The third row's cell has no control, so the 29-pixel row stays as empty space under
            ' the subtitle.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                       .Height = 29})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        End With

        sections.Add(New ViewSection())
        With sections(1)
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid panel is built and registered as the "Grid" tab before the dock itself is
            ' placed in the row below.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = _cfg.Fields.Tabs.TabDock}}})

        End With

        ' The header section is index 0 and the content section index 1, so the header is listed
        ' first.
        Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the grid tab's contents: a 100% section for the grid and a 35-pixel section for the
    ''' button strip.
    ''' </summary>
    Private Function GetGridPanel() As Panel

        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                .Height = 100}}

        With sections(0)
            .AddViewColumn(New ViewColumn() With {
                           .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                           .Width = 100,
                           .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                                       .Height = 100})
            ' The 6-pixel bottom padding keeps the grid off the button strip below it.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.Grid,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100,
                                                      .Padding = New Padding(0, 0, 0, 6)})

            ' The second section is added inside the With block but filled in after it through
            ' sections(1).
            sections.Add(New ViewSection With {
                         .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                         .Height = 35})
        End With


        sections(1).AddViewColumn(New ViewColumn)
        ' The 30-pixel row sits in the 35-pixel section, leaving 5 pixels spare.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                              .Height = 30})
        ' This empty cell has no control or width and comes ahead of the two fixed-width buttons
        ' in the row.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        ' Cancel precedes Save; each is 100 pixels wide with 10 pixels of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.GridCancelButton,
                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)})

        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.GridSaveButton,
                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll is set with a minimum area of 1150 by 240 pixels. Of the 240 height, 35 go to
        ' the button section, leaving 205 for the grid section.
        Return New Panel(sections) With
        {.AutoScrollMinSize = New Size(1150, 240),
         .AutoScroll = True}
    End Function


End Class
End Namespace
