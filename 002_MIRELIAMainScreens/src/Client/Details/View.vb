' Arranges the client details screen by placing controls supplied by a Configuration into nested
' ViewSection, ViewColumn, ViewRow and ViewCell lists, then wraps them in LayoutPanel or Panel
' objects. CreateScreen builds a fixed header with title labels and buttons above a content area
' that holds a tab dock. It fills that dock with three tabs, each built by its own private
' builder: Main, Contact and ContactLog. Initialise then selects the Main tab by the same key. The
' class creates no controls of its own; every control comes from _cfg.Fields, and this class only
' decides where each one sits and how big it is.
Imports MIRELIA.Main.Screens.Client.Details
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports MAINFORMSV = MIRELIA.Main.BaseForms.MainForm

Namespace Client.Details
    Public Class View

#Region " Properties "

        ''' <summary>
        ''' Set once in the constructor and read by every builder, so every control this class
        ''' places is the one held in this configuration's Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only stores the configuration; no layout is built until CreateScreen is called.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Initialise "

        ''' <summary>
        ''' Selects by the string key "Main", the same key CreateScreen passes to AddTabToTabDock,
        ''' so renaming the tab in one place means renaming it in the other.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

#End Region

#Region " CreateScreen "


        ''' <summary>
        ''' Builds a two-section screen: section 0 is the header with a fixed height and section 1
        ''' is the content area holding the tab dock. Each of the three tab builders runs as part of
        ''' this call, and each builds fresh section lists.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header height is fixed at 118. Its three rows below add up to 32 + 32 + 29 = 93,
            ' and with the column's 10 top and 10 bottom padding that comes to 113, which fits
            ' inside the 118.
            Dim views As New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            ' The header column gets the shared HEADER_PANEL Id and takes its background and text
            ' colours from the main form's ApplicationColor and ForeColor, so the header follows
            ' the application's colour scheme.
            views(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Row indices used below (ViewRows(0), (1), (2)) follow the order of the AddViewRow
            ' calls, so inserting a header row means renumbering every later index.
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes the percent width, and the user info label keeps a fixed 300, so
            ' only the title shrinks or grows with the window.
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Both action buttons are 160 wide with 10 of right padding, which keeps a gap between
            ' Delete and Add Client.
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddClientButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' A third cell with no control and no size settings follows the two buttons and holds
            ' the rest of the row.
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The content section is added with no size settings, unlike the fixed 118 header.
            views.Add(New ViewSection)
            ' The content column carries the shared CONTENT_PANEL Id, next to the HEADER_PANEL Id
            ' used above.
            views(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The tab keys "Main", "Contact" and "ContactLog" are the names other code must use to
            ' select these tabs; Initialise relies on "Main".
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel())

            ' The tabs are added before the TabDock control is placed into a single cell, so the
            ' content section holds the finished dock.
            views(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The outer panel is tagged with the SCREEN_PANEL Id, alongside the header and content
            ' Ids set on its columns.
            Return New LayoutPanel(views) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        '************************************************************************************************************************
        '                                          Main Panel
        '************************************************************************************************************************
        Private Function GetMainPanel() As Panel

            ' One section at 100 percent height holds four side-by-side columns, and a second
            ' fixed-height footer section is appended at the end of this method.
            Dim views As New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            ' The first column is a fixed 400 wide. Each row in it pairs a 150-wide label with an
            ' input at 100 percent, so the input gets what is left of the 400 after the 10 left
            ' and 10 right padding and the label.
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})

            ' Each field row here is a fixed 29 high, and each cell has 6 of bottom padding to
            ' space the rows apart. Rows 0 to 11 are indexed in the order they are added.
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReferenceNumberTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReferenceNumberTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TelephoneNumberTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TelephoneNumberTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NatureOfBusinessTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NatureOfBusinessTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NumberOfEmployeesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NumberOfEmployeesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ApplicationCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ApplicationCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MaterialCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MaterialCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VATNumberTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VATNumberTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RelationshipContactUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RelationshipContactUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The notes row is the only row in this column sized by percent, so it takes whatever
            ' height the eleven fixed 29-high rows leave. This pushes the repeat-customer checkbox
            ' row to the bottom of the column.
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            views(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This row comes after the percent-height notes row, so it is placed below the notes
            ' box rather than among the other fixed fields.
            views(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsRepeatCustomerCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsRepeatCustomerCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            '*********************************** Second Column **********************************************************
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 350, .Padding = New Padding(10, 10, 10, 10)})

            ' The address columns use 110-wide label cells instead of 150, because each of these
            ' columns is only 350 wide.
            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainAddress1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainAddress1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The second and third address lines have no label. An empty 110-wide cell stands in
            ' for one, so their text boxes line up under the Address1 text box.
            views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 110})
            views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainAddress2TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 110})
            views(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainAddress3TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainTownTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainTownTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCountyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCountyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainPostcodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainPostcodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainRegionNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainRegionNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The spacer is 104 wide, and the button cell adds 6 of left padding: 104 + 6 = 110,
            ' which lines the button up with the text boxes above it.
            views(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 104})
            views(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditMainAddressButton, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

            '*********************************** Third Column **********************************************************
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 350, .Padding = New Padding(10, 10, 10, 10)})

            ' Same layout as the main address column, with each field and button replaced by its
            ' invoice counterpart, so a change to one address column usually needs mirroring here.
            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceAddress1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceAddress1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 110})
            views(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceAddress2TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 110})
            views(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceAddress3TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceTownTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceTownTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceCountyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceCountyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicePostcodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicePostcodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceRegionNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceRegionNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Same 104 + 6 = 110 offset as the main address edit button, keeping the invoice edit
            ' button in line with the invoice text boxes.
            views(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 104})
            views(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditInvoiceAddressButton, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

            '*********************************** Fourth Column - for padding *********************
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' This column is sized by percent and holds one empty cell, so it absorbs any width
            ' the fixed 400 + 350 + 350 = 1100 of the first three columns leave.
            views(0).ViewColumns(3).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            views(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The footer is appended as section index 1 and kept at a fixed 35 height for a single
            ' 30-high button row.
            views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            views(1).AddViewColumn(New ViewColumn)
            views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' An empty cell with no size settings comes first, before the fixed 100-wide Cancel
            ' and Save buttons.
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Assigning to the function name sets the return value. The minimum scroll size of
            ' 1150 wide covers the 1100 of fixed column widths plus 50. For height, the 447 covers
            ' the eleven 29-high rows (319), the column's 20 of vertical padding and the 35
            ' footer, which adds up to 374 and leaves 73 for the notes row before scroll bars
            ' appear.
            GetMainPanel = New Panel(views) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

        '************************************************************************************************************************
        '                                          Contact Panel 
        '************************************************************************************************************************

        Private Function GetContactPanel() As Panel

            ' A fixed 39-high toolbar section sits above a grid section at 100 percent height.
            ' This matches the 29-high button row plus 10 top and 10 bottom padding, so 29 + 20 =
            ' 49 is more than 39; the button's space comes from inside the padded area.
            Dim views As New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                    New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The add-contact button keeps a fixed 160 width, and the percent cell after it fills
            ' the rest of the toolbar row.
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Contact_AddContactButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            views(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The contact grid is the only control in its section, and it fills the full width and
            ' height.
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is appended third, so it is indexed as views(2), after the toolbar (0)
            ' and grid (1).
            views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            views(2).AddViewColumn(New ViewColumn)
            views(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' As on the Main tab, an empty cell with no size settings comes before the fixed
            ' 100-wide Cancel and Save buttons, so the footers on both tabs share one layout.
            views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' 269 is the 39 toolbar plus the 35 footer (74), leaving 195 for the grid section
            ' before vertical scrolling starts. The 1150 width matches the Main tab.
            GetContactPanel = New Panel(views) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}

        End Function

        '************************************************************************************************************************
        '                                          Contact Log Panel 
        '************************************************************************************************************************

        Private Function GetContactLogPanel() As Panel

            ' Has the same 39-high toolbar over a 100 percent grid section as the Contact tab, but
            ' no Cancel/Save footer section.
            Dim views As New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                    New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' The 200-wide first column holds the 160-wide add button: 200 minus 20 of horizontal
            ' padding leaves 180, which is enough room.
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_AddContactLog_ClientButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' This middle column is the only percent-width column in the toolbar, and its single
            ' empty cell takes the width the fixed 200 and 500 columns leave. This places the
            ' filter column at the far edge.
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The 500-wide filter column pairs a 150-wide label with a combo box that fills the
            ' rest of the column.
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLog_ContactIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The contact log grid fills its section on its own, in the same way as the contact
            ' grid.
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ContactLogGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 229 is the 39 toolbar plus 190 for the grid section. With no footer section, this
            ' minimum is 40 less than the Contact tab's 269.
            GetContactLogPanel = New Panel(views) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}

        End Function

#End Region

    End Class  'of View
End Namespace
