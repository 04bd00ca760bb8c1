' Builds the supplier details screen as a nested layout description: sections sized by height,
' each holding columns, which hold rows of cells, and each cell hosts at most one control taken
' from the shared Configuration. CreateScreen assembles a fixed-height header with titles, user
' info and two action buttons, then a content section holding the tab dock. Before placing that
' dock it calls the three private builders, and each returned scrollable Panel is registered as a
' named tab. No control is created here, only positioned, so every filled cell points at
' _cfg.Fields. Initialise selects the Main tab and relies on CreateScreen having registered a tab
' under that name.
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Imports MIRELIA.Main.forms

Namespace Supplier.Details

    ''' <summary>
    ''' Arranges controls owned by a Configuration into layout objects. It keeps no layout state of
    ''' its own between calls, so each call to CreateScreen builds a fresh tree of sections around
    ''' the same control instances.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control placed on the screen, through Fields, and of the tab container,
        ''' through Fields.Tabs. It is set once in the constructor and shared by all builder
        ''' methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration. No layout is built until CreateScreen is called, so the
        ''' fields can still be set up between construction and that call.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Picks the tab that is shown first. The string must match the name used in CreateScreen's
        ''' first AddTabToTabDock call; renaming one without the other leaves this selection
        ''' pointing at a name this class never registered.
        ''' </summary>
        Public Sub Initialise()
            ' Uses the literal name "Main", the same literal passed when the main panel is added
            ' as a tab, so both must change together.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns the root LayoutPanel for the whole screen. It has two sections: a 118-high
        ''' header first, then a content section with no size settings that holds the tab dock. The
        ''' three tab panels are built and registered while this method runs, so calling it again
        ''' registers the tabs again on the same Tabs object.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Despite its name, cols holds sections, and each section is sized by height. The list
            ' index of a section is fixed by insertion order, so cols(0) is the header and cols(1)
            ' is the content section added further down.
            Dim cols As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 118
                }
            }

            ' The header's only column. Its Id is the HEADER_PANEL constant and its colours come
            ' from MAINFORMSV, so the header follows the application colour rather than the tab
            ' content. The 10-pixel padding on each side insets all three header rows.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                  .BackColor = MAINFORMSV.ApplicationColor,
                                  .ForeColor = MAINFORMSV.ForeColor,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })
            ' First header row, 32 high. The three header rows are 32, 32 and 29, which sum to 93;
            ' adding the column's 10-pixel top and bottom padding gives 113 of the section's 118,
            ' so taller rows would need the section height raised too.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 32
                                              })

            ' Title label takes the percent-sized share of the row, so it absorbs whatever width
            ' is left after the fixed 300 given to the user info label beside it.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100
                                                             })
            ' Fixed 300-wide cell for the user info label, added after the title so it sits at the
            ' row's far end. Changing the add order swaps their positions, since cells in a row
            ' follow list order.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 300
                                                             })

            ' Second header row, also 32 high. Rows are reached through ViewRows by index in the
            ' order they were added, so this one is ViewRows(1) below; inserting a row above it
            ' would shift every later index used in this method.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 32
                                              })

            ' Subtitle label spans the full percent width of its row, as the only cell in it.
            cols(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100
                                                             })

            ' Third header row, 29 high, reserved for the action buttons; it is the only header
            ' row that holds buttons.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })

            ' Delete button, fixed 160 wide. The 10-pixel right padding separates it from the next
            ' button; Padding takes left, top, right, bottom in that order.
            cols(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.DeleteButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })

            ' Add Supplier button, same 160 width and right padding as Delete, so the two buttons
            ' appear as an evenly spaced pair: 170 pixels per button including its gap, 340
            ' together.
            cols(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.AddSupplierButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })

            ' An empty cell with no size settings trails the two buttons in the row. It hosts no
            ' control, so whatever width the layout gives a default cell remains blank after Add
            ' Supplier.
            cols(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' Content section added with no size settings. Being second in the list, it becomes
            ' cols(1) and takes the place below the header.
            cols.Add(New ViewSection())
            ' Single column tagged with the CONTENT_PANEL constant. It receives one row whose only
            ' cell is the tab dock.
            cols(1).AddViewColumn(New ViewColumn() With {
                                  .Id = CONTENT_PANEL
                                  })


            ' Each builder returns a new Panel and it is registered under a literal name. "Main"
            ' must match the name used by Initialise; the other two names are referred to only
            ' here in this class.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
            ' The contact log panel is the last tab registered. All three registrations happen
            ' before the tab dock is placed into the layout below.
            _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel())

            ' The content column's only row holds one cell containing the tab dock itself. The row
            ' and the cell carry no size settings, so the dock's space comes from the layout's
            ' defaults for them.
            cols(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                                                            }
                                              })


            ' Wraps the two sections in a LayoutPanel tagged with the SCREEN_PANEL constant. The
            ' caller receives this root; the header and content columns can be found by their own
            ' Id values.
            Return New LayoutPanel(cols) With {.Id = SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the Main tab: a percent-height section with four columns of fields above a
        ''' 35-high footer holding Cancel and Save. Column 0 holds supplier identity fields and
        ''' notes, columns 1 and 2 hold the main and invoice addresses, and column 3 is an empty
        ''' filler. The result scrolls once its visible area falls below 1150 by 447.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' The form section is percent-sized at 100, so it takes the height left after the
            ' fixed 35-high footer section appended later.
            Dim cols As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                        .Height = 100
                                        }
                }

            ' Column 0, fixed 400 wide with 10 padding on each side. Its labels are 150 wide, so
            ' inside the 380 left after padding each text box gets 230 pixels.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 400,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            ' Every field row here is 29 high. With the cells' 6-pixel bottom padding, each
            ' control gets 23 pixels of height and the gap keeps stacked rows from touching.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Label cell, fixed 150 wide. Every label in column 0 uses the same width, so the text
            ' boxes beside them line up on one left edge.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierNameTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            ' Text box cell, percent-sized, so it fills the rest of the row after the label; with
            ' the column's inner width of 380, that is 230 pixels.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierNameTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Reference number row, ViewRows(1), follows the same label plus text box pattern as
            ' the name row, with matching widths and padding.
            cols(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierReferenceNumberTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierReferenceNumberTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Telephone row, ViewRows(2). Its label and text box use the same 150 and percent
            ' widths so all the column's inputs stay aligned.
            cols(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.TelephoneNumberTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.TelephoneNumberTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })

            ' VAT row, ViewRows(3), the last fixed-height row in column 0. Four rows of 29 come to
            ' 116 pixels above the notes row.
            cols(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.VATNumberTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.VATNumberTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            ' Notes row is percent-sized at 100, so it stretches to fill the height left in the
            ' section after the four 29-high rows, giving the notes box the room that grows with
            ' the window.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Percent,
                                              .Height = 100
                                              })
            ' Notes label keeps the 150 width of the labels above it. Its cell is as tall as the
            ' stretched row, so where the label sits vertically inside it depends on the label
            ' control's own settings.
            cols(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierNotesTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            ' Notes text box grows both ways: it takes the percent width beside the label and the
            ' stretched height of its row.
            cols(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.SupplierNotesTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })


            ' Column 1, fixed 350 wide, holding the main address. After 10 padding each side, 330
            ' remains; a 110 label leaves 220 for each text box.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 350,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            ' Eight rows of 29 follow in this column, 232 in total, seven for address fields and
            ' one for the edit button.
            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainAddress1TextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainAddress1TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110
                                                             })
            cols(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainAddress2TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110
                                                             })
            cols(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainAddress3TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Town row returns to the label plus text box pattern, with the 110 label width used
            ' throughout the column.
            cols(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainTownTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainTownTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' County row, ViewRows(4), same pattern and sizes as the town row.
            cols(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainCountyTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainCountyTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Postcode row, ViewRows(5), same pattern and sizes.
            cols(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainPostcodeTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainPostcodeTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Region row, ViewRows(6), the last field row of the main address block.
            cols(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainRegionNameTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainRegionNameTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            ' Row 7 holds the button to edit the main address, 29 high like the field rows.
            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Spacer is 104 rather than 110 because the button cell adds 6 of left padding; 104
            ' plus 6 gives 110, so the button's left edge lines up with the text boxes above it.
            cols(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 104
                                                             })
            ' Edit button takes the percent width after the spacer, 220 minus its 6 left padding,
            ' and keeps the 6 bottom padding used by the fields.
            cols(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.Main_EditMainAddressButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(6, 0, 0, 6)
                                                             })


            ' Column 2, fixed 350 wide, mirrors column 1 for the invoice address with the same 110
            ' label width and eight 29-high rows.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 350,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceAddress1TextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceAddress1TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110
                                                             })
            cols(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceAddress2TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            cols(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110
                                                             })
            cols(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceAddress3TextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Invoice town row, label plus text box with the column's standard widths.
            cols(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceTownTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceTownTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Invoice county row, ViewRows(4) of column 2.
            cols(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceCountyTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceCountyTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Invoice postcode row, ViewRows(5) of column 2.
            cols(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoicePostcodeTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoicePostcodeTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Invoice region row, ViewRows(6), the last invoice field row.
            cols(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceRegionNameTextBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 110,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            cols(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.InvoiceRegionNameTextBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Same 104 spacer as the main address block: with the button's 6 left padding it
            ' reaches 110 and aligns the button with the text boxes.
            cols(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 104
                                                             })
            ' Edit invoice address button, sized and padded like the main address edit button.
            cols(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.Main_EditInvoiceAddressButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(6, 0, 0, 6)
                                                             })


            ' Column 3 is percent-sized at 100 with no controls. The fixed columns total 400 plus
            ' 350 plus 350, 1100, so this filler absorbs any width beyond that instead of
            ' stretching the field columns.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            ' The filler's single row is percent-sized so it covers the full section height.
            cols(0).ViewColumns(3).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Percent,
                                              .Height = 100
                                              })

            ' Empty percent-wide cell, the only content of the filler column.
            cols(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                              .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                              .Width = 100
                                                              })


            ' Footer section, fixed 35 high, added second so it becomes cols(1) and sits below the
            ' form section.
            cols.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                             .Height = 35
                                             })
            ' Footer column with no size settings, holding one row for the buttons.
            cols(1).AddViewColumn(New ViewColumn())

            ' Button row is 30 high inside the 35 section, leaving 5 pixels of the section unused
            ' by the row.
            cols(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 30
                                              })

            ' Empty cell with no size settings placed before the buttons. It hosts nothing, so any
            ' width the layout gives it falls to the left of Cancel and Save.
            cols(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

            ' Cancel button, fixed 100 wide, with 10 right padding as a gap before Save.
            cols(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainCancelButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })
            ' Save button last in the row, same size and padding as Cancel; each takes 110
            ' including its gap, 220 together.
            cols(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.MainSaveButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })

            ' Scrolling starts when the visible area is smaller than 1150 by 447. The width covers
            ' the 1100 of fixed columns plus 50 spare; in height, 8 rows of 29 make 232, plus 20
            ' of column padding and the 35 footer gives 287, leaving 160 for the notes row.
            Return New Panel(cols) With {
                                        .AutoScrollMinSize = New Drawing.Size(1150, 447),
                                        .AutoScroll = True
                                        }

        End Function

        ''' <summary>
        ''' Builds the Contact tab: a 39-high toolbar with the add contact button, a percent-height
        ''' section holding the contact grid, and a 35-high footer with Cancel and Save. It scrolls
        ''' once its visible area falls below 1150 by 269.
        ''' </summary>
        Private Function GetContactPanel() As Panel

            ' Two sections are declared here and a third is appended later, so cols(0) is the
            ' toolbar, cols(1) the grid and cols(2) the footer.
            Dim cols As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                        .Height = 39
                                        },
                New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                        .Height = 100
                                        }
                }

            ' Toolbar column, percent-wide with 10 padding each side. The 29-high row plus 10 top
            ' and bottom padding comes to 49, 10 more than the section's 39.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            ' Single 29-high toolbar row, matching the field row height used on the Main tab.
            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Add contact button, fixed 160 wide, with 6 bottom padding like the field cells.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.Contact_AddContactButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            ' Explicit percent-sized spacer after the button, so the button keeps its 160 width
            ' and the rest of the row stays blank.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100
                                                             })

            ' Grid column, percent-wide with 10 padding, inside the percent-height section.
            cols(1).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            ' The grid row is percent-sized at 100 so the grid stretches with the section's
            ' height.
            cols(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Percent,
                                              .Height = 100
                                              })
            ' Contact grid fills the whole row in both directions, with 6 bottom padding.
            cols(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactGrid,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            ' Footer section, fixed 35 high, appended third so it becomes cols(2).
            cols.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                             .Height = 35
                                             })
            ' Footer column with no size settings, as on the Main tab.
            cols(2).AddViewColumn(New ViewColumn())

            ' Button row, 30 high within the 35 section.
            cols(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 30
                                              })

            ' Empty cell with no size settings ahead of the buttons, the same arrangement as the
            ' Main tab footer.
            cols(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

            ' Cancel button, 100 wide with a 10-pixel right gap before Save.
            cols(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactCancelButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })
            ' Save button, same size and padding as Cancel.
            cols(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactSaveButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 10, 0)
                                                             })

            ' Scrolls below 1150 by 269. The 39 toolbar and 35 footer take 74 of that height, so
            ' the grid section keeps at least 195 before scrolling begins.
            Return New Panel(cols) With {
                                        .AutoScrollMinSize = New Drawing.Size(1150, 269),
                                        .AutoScroll = True
                                        }

        End Function

        ''' <summary>
        ''' Builds the Contact Log tab: a 39-high toolbar with an add button on the left and a
        ''' contact filter on the right, above a percent-height section holding the contact log
        ''' grid. It has no footer and scrolls once its visible area falls below 1150 by 229.
        ''' </summary>
        Private Function GetContactLogPanel() As Panel

            ' Two sections only, so cols(0) is the toolbar and cols(1) the grid; no third section
            ' is added in this method.
            Dim cols As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                        .Height = 39
                                        },
                New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                        .Height = 100
                                        }
                }

            ' Toolbar column 0, fixed 200 wide with 10 padding each side, leaving 180 for the
            ' 160-wide button.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 200,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            cols(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Add contact log button, fixed 160 wide with 6 bottom padding, like the add button on
            ' the Contact tab.
            cols(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactLog_AddContactLog_SupplierButton,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 160,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })


            ' Toolbar column 1 is percent-sized and holds no control, so it pushes column 2's
            ' filter to the far side of the toolbar.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            cols(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Empty percent-wide cell, the only content of the spacer column.
            cols(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100
                                                             })


            ' Toolbar column 2, fixed 500 wide with 10 padding each side, leaving 480 for the
            ' filter label and combo box. The fixed toolbar columns total 200 plus 500, 700.
            cols(0).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 500,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            cols(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                              })
            ' Filter label, fixed 150 wide, leaving 330 of the 480 for the combo box.
            cols(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox_Label,
                                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Width = 150,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })
            ' Contact filter combo box takes the percent width after its label.
            cols(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            ' Grid column, percent-wide with 10 padding, inside the percent-height section.
            cols(1).AddViewColumn(New ViewColumn() With {
                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })

            cols(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = Windows.Forms.SizeType.Percent,
                                              .Height = 100
                                              })
            ' Contact log grid fills its percent-sized row in both directions, with 6 bottom
            ' padding.
            cols(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                             .Control = _cfg.Fields.ContactLogGrid,
                                                             .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                             })

            ' Scrolls below 1150 by 229. With only the 39 toolbar fixed, the grid section keeps at
            ' least 190 before scrolling begins.
            Return New Panel(cols) With {
                                        .AutoScrollMinSize = New Drawing.Size(1150, 229),
                                        .AutoScroll = True
                                        }

        End Function

    End Class
End Namespace
