' Lays out the machine range merge editor dialog from the controls held in the shared
' Configuration's Fields. CreateScreen places an 88-pixel header section with the title and
' subtitle above a content section. The content section holds the form body built by GetMainPanel.
' In the form body, the range name row and the target range combo box row sit above a separator
' and the Cancel and Save buttons. The fixed heights are chosen so that the rows plus their
' padding fill each section exactly, so change them together.
Namespace MachineRange_Merge.Editor
Public Class View
    Private ReadOnly _cfg As Configuration

#Region "Contructors"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "CreateScreen()"
    Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        'Main region
        Dim regions As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
        ' The header's two 32-pixel rows plus 10 pixels of top and bottom padding take 84 of the
        ' 88 pixels.
        regions.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
        regions(0).AddViewColumn(
            New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        regions(0).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})

        regions(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        regions(0).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        regions(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        regions.Add(New CloudStreet.WinForms.Layout.Views.ViewSection())
        regions(1).AddViewColumn(
            New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel runs on every CreateScreen call, so each screen gets a new body panel and a
        ' new Separator, while the Fields controls are reused.
        regions(1).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(regions) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Form body: name and target range rows, then a separator and the Cancel and Save buttons.
    ''' </summary>
    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        Dim regions As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
        ' The section height is exactly 29 + 29 pixels of rows plus 10 + 10 pixels of column
        ' padding, which is 78.
        regions.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 78})
        ' The fixed 600-pixel column caps the width of the name and target rows, whatever the
        ' dialog width.
        regions(0).AddViewColumn(
            New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        regions(0).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' Each label takes a fixed 150 pixels and its input the rest of the row. The 6-pixel
        ' bottom padding separates the two rows.
        regions(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MachineRangeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        regions(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MachineRangeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        regions(0).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        regions(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewMachineRangeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        regions(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewMachineRangeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The section height is exactly 5 + 40 pixels of rows plus the column's 10-pixel bottom
        ' padding, which is 55.
        regions.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
        regions(1).AddViewColumn(
            New CloudStreet.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        regions(1).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
        regions(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})
        regions(1).ViewColumns(0).AddViewRow(
            New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
        ' An empty cell with no size set comes before the two 100-pixel buttons in this row.
        regions(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell)
        ' Cancel is added before Save, and only Cancel has 10 pixels of right padding, which sets
        ' the gap between the two buttons.
        regions(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        regions(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New CloudStreet.WinForms.Layout.Panels.Panel(regions)
    End Function

#End Region

End Class
End Namespace
