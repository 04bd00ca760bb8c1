' Builds the control layout for an issue-details screen from nested ViewSection, ViewColumn,
' ViewRow and ViewCell objects, placing controls that all come from the injected configuration's
' Fields. CreateScreen makes a fixed-height header with titles, user info and three action
' buttons, above a content section that holds a tab dock. Before it places the dock, it registers
' a "Main" tab whose panel comes from GetMainPanel: a two-column form with a cancel and save
' footer. Initialise selects that same "Main" tab, so it should run only after CreateScreen has
' added it. Rows and cells are reached by index right after they are added, so the order of the
' Add calls decides where each control lands.
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Telerik
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Namespace Issue.Details
Public Class View


#Region "Standard Screen Setup"


    ''' <summary>
    ''' The only state the view keeps; every placed control is read from _cfg.Fields, and the view
    ''' itself creates only layout containers and empty filler cells.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Sub New(config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' Selects the tab by the literal name "Main", which exists only once CreateScreen has called
    ''' AddTabToTabDock with the same string; renaming one without the other breaks the selection.
    ''' </summary>
    Public Sub Initialise()

        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub
    ''' <summary>
    ''' Returns the outer screen panel, tagged SCREEN_PANEL, with two sections: the 118-high header
    ''' and a content section with no explicit height.
    ''' </summary>
    Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection)

        ' The 118 height covers the header column's rows, 32 + 32 + 29 = 93, plus its 10 top and
        ' 10 bottom padding for 113, which leaves 5 spare.
        sections.Add(New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 118
            })

        sections(0).AddViewColumn(New ViewColumn With {
            .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
            })

        ' ViewRows(0) is the row added by this call, so each later index here must match the
        ' number of AddViewRow calls made before it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
            })
        ' The title cell is sized by percent and shares the row with the user info cell, which is
        ' fixed at 300 wide.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
            })
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
            .WidthSizeType = SizeType.Absolute,
            .Width = 300
            })

        ' The second header row has only the subtitle, sized at 100 percent.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
        })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
        })

        ' The three action buttons are each 160 wide with 10 of right padding, laid out left to
        ' right in the order delete, add issue, close issue.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.DeleteButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddIssueButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CloseIssueButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })


        ' An empty ViewCell with default sizing comes after the buttons and holds no control; the
        ' footer in GetMainPanel puts the same kind of empty cell before its buttons instead.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        'Add Content Tab Panels
        sections.Add(New ViewSection)
        ' This column carries the CONTENT_PANEL id and gets a single row that holds the whole tab
        ' dock.
        sections(1).AddViewColumn(New ViewColumn With {
            .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
        })

        ' The Main tab panel is built and registered before the dock is placed in the layout, and
        ' its name has to match the one Initialise selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

        ' This row is filled by setting ViewCells directly instead of calling ViewCells.Add
        ' afterwards, and neither the row nor its cell sets a size.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                    }
            })

        ' The two sections become one LayoutPanel; the header and content ids set above stay on
        ' their columns inside it.
        Dim LayoutPanel = New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        Return LayoutPanel

    End Function

#End Region

#Region "Create Screen Sections"

    ''' <summary>
    ''' Builds the Main tab's panel: a body section at 100 percent height with two columns, each set
    ''' to 100 percent width, and then a 35-high footer section, all inside a scrolling Panel.
    ''' </summary>
    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of ViewSection)

        sections.Add(New ViewSection With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
            })

        sections(0).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
            })

        ' Each form row below follows one pattern: 29 high, a 120-wide label cell and a
        ' 100-percent value cell, both with 6 of bottom padding, so the controls get 23 of height.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueNumberTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueNumberTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ClientNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ClientNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MachineFullNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MachineFullNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueStatusNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueStatusNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueTitleTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueTitleTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The details row is the only percent-height row in the left column, so it takes the
        ' height the other nine fixed rows leave; those use 9 × 29 = 261, plus 20 of column
        ' padding.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
            })

        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueDetailsTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueDetailsTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionPriorityIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ActionPriorityIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.DueDateDatePicker_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.DueDateDatePicker,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedByUserDisplayNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedByUserDisplayNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' Rows 8 and 9 each hold two label and value pairs; the second label is 60 wide with 15 of
        ' left padding to separate it from the first value, and both value cells are set to 100
        ' percent.
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedDateTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 60,
            .Padding = New Padding(15, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.CompletedDateTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedByUserDisplayNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedByUserDisplayNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedDateTimeTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 60,
            .Padding = New Padding(15, 0, 0, 6)
        })
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.AddedDateTimeTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The right column uses the same width and padding settings as the left, so both are
        ' declared with equal percent widths.
        sections(0).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
            })

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        ' The grid label is 100 wide, not the 120 used by the left-column labels.
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueActionGrid_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' An empty percent-width cell sits between the label and the add-action button, so the
        ' button is the last cell in the row.
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        ' The button has 6 of left padding and 6 of bottom padding, matching the bottom gap of the
        ' label in this row.
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.Main_AddIssueActionButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(6, 0, 0, 6)
        })

        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            })

        ' Row 1 holds only an empty cell, giving a 29-high gap between the label row and the grid.
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        ' As the right column's only percent-height row, it gives the action grid all the height
        ' left after the two 29-high rows and the padding.
        sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
            })

        sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.IssueActionGrid,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        'Add Footer row
        sections.Add(New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 35
            })
        ' Here sections(1) is this method's footer section, not the content section built in
        ' CreateScreen.
        sections(1).AddViewColumn(New ViewColumn)
        ' The 30-high row sits inside the 35-high footer section.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 30
            })

        ' The empty cell comes first, so cancel and then save follow it as the last two cells of
        ' the row, each 100 wide with 10 of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })

        ' AutoScrollMinSize with AutoScroll set makes the panel scroll once it is smaller than
        ' 1150 by 447. At 447 high, the left column's fixed rows and padding take 281 and the
        ' footer takes 35, which leaves about 131 for the details row.
        Dim LayoutPanel = New CloudStreet.WinForms.Layout.Panels.Panel(sections) With {
            .AutoScrollMinSize = New Size(1150, 447),
            .AutoScroll = True
        }

        Return LayoutPanel

    End Function

#End Region

End Class
End Namespace
