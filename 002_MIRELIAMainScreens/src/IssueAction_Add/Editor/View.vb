' Builds the form layout for adding an issue action, using controls that the Configuration passed
' to the constructor already holds in its Fields. CreateScreen is the only public entry point. It
' makes a two-section screen: a fixed-height coloured header with a title and subtitle, and a
' content section that holds the panel built by GetMainPanel. GetMainPanel stacks seven
' label-and-input rows above a separator and a Cancel/Save button row. The class keeps no state
' apart from the configuration, so each call builds a new layout tree around the same control
' instances.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports MIRELIA.Common

Namespace IssueAction_Add.Editor
    Public Class View
#Region "Private Fields"

        ''' <summary>
        ''' Source of every input control, label and button placed on the screen. This class only
        ''' arranges these controls; it never creates or configures them, apart from the separator
        ''' and one empty filler cell.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Only stores the configuration. Its Fields are not read until CreateScreen runs, so they
        ''' must be populated before that call.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Assembles the whole screen. It returns a LayoutPanel tagged with the SCREEN_PANEL id,
        ''' whose two sections are tagged HEADER_PANEL and CONTENT_PANEL.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header height works out as the column's 10 px top and bottom padding plus two 32
            ' px rows: 10 + 32 + 32 + 10 = 84, which fits inside the 88 px section. Raising either
            ' row height or the padding by more than 4 px in total would overflow it.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }

            ' The header colours come from MAINFORMSV, so this header matches the application
            ' colour and foreground used elsewhere, rather than using colours set here.
            sections(0).AddViewColumn(New ViewColumn With {
                                          .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' Every later lookup uses positional indexes such as ViewRows(0) and ViewRows(1),
            ' which depend on AddViewRow appending rows in call order. Inserting a row here means
            ' renumbering the indexes that follow.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 32
                                                  })
            ' The title takes the full width of the first header row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 32
                                                  })
            ' The subtitle goes into the second row, at index 1, which exists only because of the
            ' AddViewRow call just before.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' This section gets no size settings, unlike the header, so it keeps whatever defaults
            ' ViewSection has. It is the part of the screen not given a fixed height.
            sections.Add(New ViewSection())

            sections(1).AddViewColumn(New ViewColumn With {
                                          .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                                      })

            ' Here the row is built with its cell list set inline instead of through AddViewRow
            ' plus ViewCells.Add. GetMainPanel is called at this point, so the main form panel is
            ' built whenever CreateScreen runs.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .ViewCells = New List(Of ViewCell) From {
                                                          New ViewCell With {
                                                              .Control = GetMainPanel(),
                                                              .Padding = New Padding(5, 0, 5, 0)
                                                          }
                                                      }
                                                  })

            ' The second constructor argument is passed as Nothing.
            Return New LayoutPanel(sections, Nothing) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Builds the form body as a Panel with two sections: a fixed 600 px wide column of
        ''' labelled inputs, and a footer holding a separator and the buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The 397 px height matches the rows below exactly. There are five 29 px rows and two
            ' 116 px rows, giving 145 + 232 = 377, plus the column's 10 px top and bottom padding,
            ' giving 397. Changing any row height means changing this figure to match.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 397}
            }

            ' The column has a fixed 600 px width, so the form does not widen with the screen. The
            ' 10 px padding on each side leaves 580 px for the label and input cells.
            sections(0).AddViewColumn(New ViewColumn With {
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 600,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' Each form row follows the same pattern: a 120 px label cell, then an input cell at
            ' 100 percent width. Both cells have 6 px bottom padding, which leaves 23 px of a 29
            ' px row for the control and puts a gap between rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.AddedByUIDComboBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The combo box shares the row with its label, using the width-percent setting, while
            ' the label keeps its absolute 120 px.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.AddedByUIDComboBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.PrevIssueIDComboBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.PrevIssueIDComboBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.IssueTitleTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.IssueTitleTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.ActionPriorityIDComboBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.ActionPriorityIDComboBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The two 116 px rows give the detail text boxes room for several lines. After the 6
            ' px bottom padding, 110 px is left for each box.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 116})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.IssueDetailsTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.IssueDetailsTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' This row is at index 5 and must stay second among the tall rows for the 397 px
            ' section total to remain correct. Only the total depends on it, not the order.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 116})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.ActionDetailsTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.ActionDetailsTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The last form row, index 6, holds the check box and its label. It uses the same 120
            ' px label, 100 percent control and 6 px padding pattern as the text rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.Close_IssueCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.Close_IssueCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer height is the column's 10 px bottom padding plus a 5 px separator row and
            ' a 40 px button row: 10 + 5 + 40 = 55.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            ' Only the bottom and side padding are set. The separator therefore sits directly
            ' below the form section, and the 10 px bottom padding spaces the buttons from the
            ' panel edge.
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' A new Separator is created on each call, unlike the other controls, which come from
            ' the configuration.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = New CloudStreet.WinForms.Controls.Separators.Separator()
                                                                 })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell has no control and no size settings. It comes first in the row, so the two
            ' fixed-width buttons are placed after it.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel has a 10 px right padding, which separates it from Save. Both buttons have 10
            ' px top padding, so each gets 30 px of the 40 px row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.MainCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 10, 10, 0)
                                                                 })
            ' Save is the last cell, so it sits after Cancel with no right padding of its own.
            ' Swapping the two cells would also require moving the 10 px gap to the other button.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.MainSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 10, 0, 0)
                                                                 })

            ' The two trailing constructor arguments are passed as Nothing. The result is placed
            ' into the content section by CreateScreen.
            Return New Panel(sections, Nothing, Nothing)
        End Function


#End Region


    End Class
End Namespace
