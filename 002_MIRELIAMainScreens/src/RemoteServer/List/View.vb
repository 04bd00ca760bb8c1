Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace RemoteServer.List
''' <summary>
''' Lays out the remote servers list: a fixed header, then a tab
''' dock whose only tab holds the grid and its Add button.
''' </summary>
Public Class View

    ''' <summary>
    ''' The configuration whose Fields supply every control placed in the layout.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Called by Configuration.Initialise after the default tab is chosen; it selects TAB_GRID
    ''' explicitly.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab(TAB_GRID)
    End Sub

    ''' <summary>
    ''' Returns a two-section layout, a fixed-height header and a content section holding the tab
    ''' dock; each call builds new view objects around the same Fields controls.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Const HEADERHEIGHT As Integer = 92

        ' The header section is 92 + 26 = 118 high; its three rows take 32 + 32 + 29 = 93, plus 20
        ' of top and bottom padding, 113 in all.
        Dim sections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = HEADERHEIGHT + 26}}

        ' The header column takes the application's colours and 10 of padding on every side.
        With sections(0)
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                           .BackColor = MAINFORMSV.ApplicationColor,
                           .ForeColor = MAINFORMSV.ForeColor,
                           .Padding = New Padding(10, 10, 10, 10)})

            ' First header row: the title takes the full percentage width beside the user-info
            ' label's fixed 300.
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
            ' An empty cell that only fills the third header row, which is 29 high.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        End With

        sections.Add(New ViewSection())
        With sections(1)
            ' Configuration.Screen finds this column by the CONTENT_PANEL id to move focus, so the
            ' id must stay on the column that holds the tab dock.
            .AddViewColumn(New ViewColumn With {
                           .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid panel is attached to the grid tab before the tab dock is placed in the row
            ' below.
            _cfg.Fields.Tabs.AddTabToTabDock(TAB_GRID, GetGridPanel())

            .ViewColumns(0).AddViewRow(New ViewRow With {
                                       .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = _cfg.Fields.Tabs.TabDock}}})
        End With

        Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the grid tab's page, with the grid above a 35-high strip that holds the Add button.
    ''' </summary>
    Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel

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
            ' The 6 of bottom padding leaves a gap between the grid and the button strip.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                      .Control = _cfg.Fields.Grid,
                                                      .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                                                      .Width = 100,
                                                      .Padding = New Padding(0, 0, 0, 6)})
        End With

        sections.Add(New ViewSection With {
                     .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                     .Height = 35})
        sections(1).AddViewColumn(New ViewColumn)
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                                              .Height = 30})
        ' An empty cell placed ahead of the button in the same 30-high row; the button's own cell
        ' is a fixed 140 wide with 10 of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.AddRemoteServerButton,
                                                             .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                             .Width = 140,
                                                             .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, a 600 by 240 minimum scroll area is kept, so a smaller panel scrolls
        ' instead of shrinking its content.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With
        {.AutoScrollMinSize = New Size(600, 240),
         .AutoScroll = True}
    End Function

End Class
End Namespace
