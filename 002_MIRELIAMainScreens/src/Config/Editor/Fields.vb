Imports CloudStreet.WinForms.CloudStreet.Reporting
Imports System.ComponentModel
Imports CloudStreet.Classes
Imports CloudStreet.Classes.AppSettings
Imports CloudStreet.Classes.Data
Imports CloudStreet.WinForms.Classes
Imports CloudStreet.WinForms.Controls.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Config.Editor
    ''' <summary>
    ''' Holds the controls of the administrators' options screen. The header labels, the two main
    ''' buttons, the screen number and the title come first; the option fields follow.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Builds and holds every control of the options screen: two header labels, Save and Close
        ''' buttons, and one caption label plus one input for each option. All the work happens in
        ''' the constructor, which creates each control and sets its caption, length limit and
        ''' height, then ties it to the Admin security group. No option value is read from or
        ''' written to data in this class; the inputs start empty. The two header labels are reached
        ''' through IFields, while the buttons, the user info label and the option pairs are plain
        ''' public properties.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The title and subtitle labels are the only members here that implement IFields, so
        ''' renaming or retyping either one means keeping its Implements clause in step with that
        ''' interface.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the two labels above, this label is not part of IFields and keeps no Implements
        ''' clause.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The screen number is fixed when the object is built.
        ''' </summary>
        Public Property AppScreenID As Integer? = 485
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ApplicationTitle As String = Nothing

        ''' <summary>
        ''' New Integer? holds no value, which is not the same as 0. Callers must check HasValue
        ''' before reading Value.
        ''' </summary>
        Public Property ConfigID As Integer? = New Integer?
        ''' <summary>
        ''' From here on, each option is a pair of properties: an input, and a label whose property
        ''' name is the input's name followed by _Label. The constructor builds them in this same
        ''' order.
        ''' </summary>
        Public Property CompanyEmailAddressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CompanyEmailAddressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CompanyFooterTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CompanyFooterTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CurrentDateTimeDateTimePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CurrentDateTimeDateTimePicker As CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker
        Public Property OrderNumberPrefixTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderNumberPrefixTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property QuotePriceDetailsTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property QuotePriceDetailsTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property QuoteResponsibilityTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property QuoteResponsibilityTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property QuoteServiceExchangeTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property QuoteServiceExchangeTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ReportAddressTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ReportAddressTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ReportContactTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ReportContactTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ReportFileFolderTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ReportFileFolderTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TestEmailAddressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TestEmailAddressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Every control is built here, so all control properties except HeaderPanelUserInfoLabel
        ''' are set once the object exists. ApplicationTitle stays Nothing and ConfigID stays empty.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' The configuration is stored before any control is built, and because the field is
            ' ReadOnly this constructor is the only place that can set it.
            _cfg = configuration

            ' The title uses a 14-point font and the subtitle a 12-point one, both with the same
            ' two False flags passed to GetFont. The title is white and the subtitle yellow.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = Color.White,
                .Caption = "MIRELIA Options"
                }

            ' The subtitle gets no caption here, and only the title text is fixed in this class.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = Color.Yellow
                }

            ' Close has the Name CancelButton, which differs from its property name
            ' MainCancelButton. Save and all the labels get no Name at all, so code that looks
            ' controls up by Name can reach Close and the inputs but not Save or the labels.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Name = "CancelButton",
                .Caption = "&Close"
            }
            ' Both main buttons are 29 pixels high, taller than the 23 used for the inputs, and
            ' have DefaultTabStop turned off.
            MainCancelButton.Height = 29
            MainCancelButton.DefaultTabStop = False

            ' Save is the only control in this class with IsDataAction set to True. Close keeps
            ' whatever value the button type starts with.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save"
            }
            MainSaveButton.Height = 29
            MainSaveButton.DefaultTabStop = False
            ' Only Save is tied to the Admin group. Close gets no group, so any user who opens the
            ' screen can still leave it.
            MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' Each input's Name repeats its property name exactly, for example
            ' CompanyEmailAddressTextBox. Keep the two in step when renaming either one. The
            ' company address is capped at 50 characters.
            CompanyEmailAddressTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "CompanyEmailAddressTextBox",
                .MaxLength = 50
                }
            ' For every input, Height is set after its With block, and every input uses 23 pixels.
            ' That includes the date picker and the multi-line boxes further down.
            CompanyEmailAddressTextBox.Height = 23
            CompanyEmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
            ' Every input gets the Admin group together with an Enabled design permission, while its
            ' label gets the group alone. Give any new field the same pair so non-admins lose it
            ' the same way as the others.
            CompanyEmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' Each label is built right after its input and gets only a caption and the Admin
            ' group, with no Name, height or design permission type.
            CompanyEmailAddressTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Company Email Address:"
                }
            CompanyEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The footer text is a single line capped at 500 characters, the same limit the report
            ' file folder uses.
            CompanyFooterTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "CompanyFooterTextTextBox",
                .MaxLength = 500
                }
            CompanyFooterTextTextBox.Height = 23
            CompanyFooterTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            CompanyFooterTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            CompanyFooterTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Company Footer Text:"
                }
            CompanyFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' Both bounds fall on day 01 of month 01, so they read the same whether the text is
            ' taken day-first or month-first. The display puts day before month on a 24-hour
            ' clock, so half past two in the afternoon shows as 14:30.
            CurrentDateTimeDateTimePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker() With {
                .Name = "CurrentDateTimeDateTimePicker",
                .MinValue = "01/01/1900 00:00",
                .MaxValue = "01/01/2050 00:00",
                .FormatString = "dd/MM/yyyy HH:mm"
                }
            ' The date picker follows the same height and permission steps as the text boxes, so
            ' it is handled the same way as the other inputs under the Admin group.
            CurrentDateTimeDateTimePicker.Height = 23
            CurrentDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Admin"
            CurrentDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            CurrentDateTimeDateTimePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Current Date/Time:"
                }
            CurrentDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The order prefix has the smallest limit of any input here, 10 characters, against 50
            ' for the company address and more for every other field.
            OrderNumberPrefixTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "OrderNumberPrefixTextBox",
                .MaxLength = 10
                }
            OrderNumberPrefixTextBox.Height = 23
            OrderNumberPrefixTextBox.ControlPermissions.SecurityGroup = "Admin"
            OrderNumberPrefixTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            OrderNumberPrefixTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Order Number Prefix:"
                }
            OrderNumberPrefixTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The three quote texts share identical settings: 2500 characters, multi-line, and a
            ' starting height of 23 pixels. A new quote text would copy this block along with its
            ' label and its two permission lines.
            QuotePriceDetailsTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "QuotePriceDetailsTextTextBox",
                .MaxLength = 2500,
                .IsMultiLine = True
                }
            ' The multi-line boxes start at the same 23-pixel height as the single-line boxes;
            ' nothing in this class makes them taller.
            QuotePriceDetailsTextTextBox.Height = 23
            QuotePriceDetailsTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            QuotePriceDetailsTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            QuotePriceDetailsTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Quote Price Details Text:"
                }
            QuotePriceDetailsTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            QuoteResponsibilityTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "QuoteResponsibilityTextTextBox",
                .MaxLength = 2500,
                .IsMultiLine = True
                }
            QuoteResponsibilityTextTextBox.Height = 23
            QuoteResponsibilityTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            QuoteResponsibilityTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            QuoteResponsibilityTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Quote Responsibility Text:"
                }
            QuoteResponsibilityTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            QuoteServiceExchangeTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "QuoteServiceExchangeTextTextBox",
                .MaxLength = 2500,
                .IsMultiLine = True
                }
            QuoteServiceExchangeTextTextBox.Height = 23
            QuoteServiceExchangeTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            QuoteServiceExchangeTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            QuoteServiceExchangeTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Quote Service Exchange Text:"
                }
            QuoteServiceExchangeTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The report address and contact allow 250000 characters each, a hundred times the
            ' 2500 allowed for each quote text.
            ReportAddressTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "ReportAddressTextTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True
                }
            ReportAddressTextTextBox.Height = 23
            ReportAddressTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            ReportAddressTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ReportAddressTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Report Address:"
                }
            ReportAddressTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The report contact is built exactly like the report address: the same limit,
            ' multi-line, and the same permission pair.
            ReportContactTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "ReportContactTextTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True
                }
            ReportContactTextTextBox.Height = 23
            ReportContactTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            ReportContactTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ReportContactTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Report Contact:"
                }
            ReportContactTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The report folder is kept as plain single-line text of up to 500 characters. Nothing
            ' in this class checks what the text names.
            ReportFileFolderTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "ReportFileFolderTextBox",
                .MaxLength = 500
                }
            ReportFileFolderTextBox.Height = 23
            ReportFileFolderTextBox.ControlPermissions.SecurityGroup = "Admin"
            ReportFileFolderTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ReportFileFolderTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Report File Folder:"
                }
            ReportFileFolderTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

            ' The test address allows 100 characters, twice the 50 of the company address. A
            ' company address always fits here, but a long test address will not fit the company
            ' box.
            TestEmailAddressTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "TestEmailAddressTextBox",
                .MaxLength = 100
                }
            ' The test address is the last input built, with the same 23-pixel height and
            ' permission pair as every input before it.
            TestEmailAddressTextBox.Height = 23
            TestEmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
            TestEmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            TestEmailAddressTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Test Email Address:"
                }
            ' This is the last pair. A new option added below it needs the same steps: a Name
            ' matching its property, a MaxLength, Height 23, the Admin group, and an Enabled
            ' design permission on the input, plus a captioned label with the Admin group.
            TestEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
        End Sub
    End Class

End Namespace
