' Holds the controls and plain record values for a machine details screen, and builds all of them
' in one constructor. The constructor makes the header labels, a single tab and the action
' buttons. It then makes label and field pairs, tagging each with a security group name and, for
' fields, a design permission type. It runs in a fixed order: it stores the configuration first,
' makes the tab before the tab strip that wraps it, and ends by hooking custom key handling on
' that strip with the stored configuration. The nullable record properties such as the IDs, prices
' and transfer flag start as Nothing and are never set inside this class.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Enums
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports System.Drawing

Namespace Machine.Details
    ''' <summary>
    ''' This class defines the controls and state for the machine details screen. The constructor creates every control and assigns its security group and
    ''' permission; layout is not done here.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Private Variables "

        ''' <summary>
        ''' Assigned once in the constructor and read only by the final call that sets up custom key
        ''' handling on the tab strip, so it must be stored before that call runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Header Controls "

        ''' <summary>
        ''' Part of the IFields contract; the constructor gives it a 14-point white font and a fixed
        ''' "Machine Details" caption.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Also part of IFields, but the constructor sets only a 12-point yellow font and no
        ''' caption, so its text stays unset until something outside this class assigns it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' Unlike the two labels above it carries no Implements clause, so code that sees only the
        ''' IFields interface cannot reach it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel() As Label

        ''' <summary>
        ''' The only property here given a non-null default at declaration; being a nullable
        ''' settable property, callers can still replace or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 997

        ''' <summary>
        ''' Built last in the constructor from a one-item list holding MainTab, so the strip always
        ''' starts with exactly one tab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property MainTab As Tab

#End Region

#Region " Main Controls "

        ''' <summary>
        ''' Save is flagged as a data action and gated by the "Machines" group, while Cancel gets
        ''' neither a flag nor a group; both are kept out of the default tab order.
        ''' </summary>
        Public Property MainSaveButton() As Button
        Public Property MainCancelButton() As Button

        ''' <summary>
        ''' These buttons share a height of 29, except the supplier edit button, which is 23 like
        ''' the fields. The security groups differ by purpose: the four view buttons and the machine
        ''' edit button use "Sales", export uses "Machines" and supplier edit uses "Suppliers".
        ''' </summary>
        Public Property ViewAncillaryEquipmentButton() As Button
        Public Property ViewSparePartButton() As Button
        Public Property ViewIssueButton() As Button
        Public Property ViewJobButton() As Button
        Public Property EditMachineButton() As Button
        Public Property ExportReportButton() As Button
        Public Property Main_EditSupplierButton() As Button

#End Region

#Region " Other Variables "

        ''' <summary>
        ''' Declared nullable so "not yet loaded" (Nothing) stays distinct from a real zero, False
        ''' or empty string; nothing in this class fills them.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property DeliveryOptionID As Integer? = Nothing
        Public Property HasBeenTransferred As Boolean? = Nothing
        Public Property MachineCustomerPrice As Decimal? = Nothing
        Public Property MachineDiscountPercent As Decimal? = Nothing
        Public Property MachineFullName As String = Nothing
        Public Property MachineID As Integer? = Nothing
        Public Property MachineModelID As Integer? = Nothing
        Public Property MachineRangeID As Integer? = Nothing
        Public Property MachineSupplierPrice As Decimal? = Nothing
        Public Property OrderStatusID As Integer? = Nothing
        Public Property SalesOrderID As Integer? = Nothing
        Public Property SaleTypeID As Integer? = Nothing

        ''' <summary>
        ''' Each field below has a matching _Label property whose caption is the text shown beside
        ''' it, so renaming or removing a field means handling both members of the pair.
        ''' </summary>
        Public Property ClientNameTextBox_Label As Label
        Public Property ClientNameTextBox As NonMaskedTextBox

        Public Property COANoTextBox_Label As Label
        Public Property COANoTextBox As NonMaskedTextBox

        Public Property DefaultEngineerUIDComboBox_Label As Label
        Public Property DefaultEngineerUIDComboBox As ComboBox

        Public Property InstallationDateTextBox_Label As Label
        ''' <summary>
        ''' Declared over Date? so an empty box can stand for no installation date rather than
        ''' forcing a default date.
        ''' </summary>
        Public Property InstallationDateTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property InstallationPackTextBox_Label As Label
        Public Property InstallationPackTextBox As NonMaskedTextBox

        Public Property InstallationPackSentDateDatePicker_Label As Label
        ''' <summary>
        ''' A DatePicker rather than a masked text box; the three pickers here share one range and a
        ''' day/month/year digit format, unlike the two masked date boxes.
        ''' </summary>
        Public Property InstallationPackSentDateDatePicker As DatePicker

        Public Property LadderTextBox_Label As Label
        Public Property LadderTextBox As NonMaskedTextBox

        Public Property MachineControlSystemIDComboBox_Label As Label
        Public Property MachineControlSystemIDComboBox As ComboBox

        Public Property MachineModelNumberTextBox_Label As Label
        Public Property MachineModelNumberTextBox As NonMaskedTextBox

        Public Property MachineRangeNameTextBox_Label As Label
        Public Property MachineRangeNameTextBox As NonMaskedTextBox

        Public Property MainASoftwareTextBox_Label As Label
        Public Property MainASoftwareTextBox As NonMaskedTextBox

        Public Property MainBSoftwareTextBox_Label As Label
        Public Property MainBSoftwareTextBox As NonMaskedTextBox

        Public Property MazakPOTextBox_Label As Label
        Public Property MazakPOTextBox As NonMaskedTextBox

        Public Property NCControlUnitTextBox_Label As Label
        Public Property NCControlUnitTextBox As NonMaskedTextBox

        Public Property NCModelTextBox_Label As Label
        Public Property NCModelTextBox As NonMaskedTextBox

        Public Property NCSerialNoTextBox_Label As Label
        Public Property NCSerialNoTextBox As NonMaskedTextBox

        Public Property OEMNoTextBox_Label As Label
        Public Property OEMNoTextBox As NonMaskedTextBox

        Public Property OrderNoTextBox_Label As Label
        Public Property OrderNoTextBox As NonMaskedTextBox

        Public Property PreviousOwnerClientNameTextBox_Label As Label
        Public Property PreviousOwnerClientNameTextBox As NonMaskedTextBox

        Public Property SaleTypeNameTextBox_Label As Label
        Public Property SaleTypeNameTextBox As NonMaskedTextBox

        Public Property SerialNoTextBox_Label As Label
        Public Property SerialNoTextBox As NonMaskedTextBox

        Public Property SpecificationDetailsTextBox_Label As Label
        Public Property SpecificationDetailsTextBox As NonMaskedTextBox

        Public Property SupplierIDSelector_Label As Label
        ''' <summary>
        ''' The supplier is shown as text in this read-only box, while the numeric key sits apart in
        ''' SupplierID and the row's own "&gt;&gt;" button sits in SupplierIDSelector_Button; keep
        ''' all three in step when changing the supplier row.
        ''' </summary>
        Public Property SupplierIDSelector As NonMaskedTextBox
        Public Property SupplierIDSelector_Button As Button
        ''' <summary>
        ''' A plain nullable ID with no control behind it, so it starts as Nothing until assigned
        ''' from outside this class.
        ''' </summary>
        Public Property SupplierID As Integer?

        Public Property TransferDateTextBox_Label As Label
        Public Property TransferDateTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property WarrantyEndDateDatePicker_Label As Label
        Public Property WarrantyEndDateDatePicker As DatePicker

        Public Property WarrantyPeriodTextBox_Label As Label
        ''' <summary>
        ''' Typed over a non-nullable Integer, unlike the nullable date boxes, so this field has no
        ''' separate empty state at the type level.
        ''' </summary>
        Public Property WarrantyPeriodTextBox As MaskedNumericTextBox(Of Integer)

        Public Property WarrantyStartDateDatePicker_Label As Label
        Public Property WarrantyStartDateDatePicker As DatePicker

#End Region

#Region " Sub New "

        ''' <summary>
        ''' Every control is created here in a single pass, and every member but the label, tab,
        ''' button and record properties is left as Nothing if this constructor is bypassed.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            ' Kept so the last step of this constructor can pass it to the tab strip's key handler
            ' setup.
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Machine Details"}

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' The caption is fixed at construction from WFSV.CurrentUser: a display name of "A"
            ' and a role of "B" gives "A - B", and it will not follow a later change of user.
            ' AutoSize is off, so the top-right alignment works within whatever size layout gives
            ' the label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The name "Main" matches the second argument passed to the TabStrip at the end of
            ' this constructor; change both together.
            MainTab = New Tab With {
                .Name = "Main",
                .Caption = "Machine Details"}
            MainTab.ControlPermissions.SecurityGroup = "Machines"

            ' The name "CancelButton" is set explicitly, while the save button is given no name
            ' here.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Marked as a data action, the same as the transfer button and the supplier ">>"
            ' button, while the navigation and export buttons are not.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Machines"

            ' The four "view" buttons share one pattern: a caption ending in ">>", a name starting
            ' with "View", the "Sales" group and no data-action flag.
            ViewAncillaryEquipmentButton = New Button With {.Caption = "Ancillar&y Equipment >>", .Name = "ViewAncillaryEquipment", .Height = 29, .IsDataAction = False}
            ViewAncillaryEquipmentButton.ControlPermissions.SecurityGroup = "Sales"

            ViewSparePartButton = New Button With {.Caption = "Sp&are Parts >>", .Name = "ViewSparePart", .Height = 29, .IsDataAction = False}
            ViewSparePartButton.ControlPermissions.SecurityGroup = "Sales"

            ViewIssueButton = New Button With {.Caption = "&Issue History >>", .Name = "ViewIssue", .Height = 29, .IsDataAction = False}
            ViewIssueButton.ControlPermissions.SecurityGroup = "Sales"

            ViewJobButton = New Button With {.Caption = "Service Hist&ory >>", .Name = "ViewJob", .Height = 29, .IsDataAction = False}
            ViewJobButton.ControlPermissions.SecurityGroup = "Sales"

            ' The only button in this group flagged as a data action, and its caption reads as a
            ' transfer although its name and property say edit.
            EditMachineButton = New Button With {.Caption = "T&ransfer Machine", .Name = "EditMachine", .Height = 29, .IsDataAction = True}
            EditMachineButton.ControlPermissions.SecurityGroup = "Sales"

            ExportReportButton = New Button With {.Caption = "E&xport Machine History Report", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = "Machines"

            ' Height 23 matches the field rows rather than the 29 used by the other buttons, and
            ' the group is "Suppliers" rather than "Machines" or "Sales".
            Main_EditSupplierButton = New Button With {.Caption = "E&DIT", .Name = "EditSupplier", .Height = 23, .IsDataAction = False}
            Main_EditSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"

            ' Each field sets SecurityGroup and a DesignPermissionType of ReadOnly or Enabled, while its
            ' label gets only the group. A new field should follow the same pattern so it is gated
            ' like its neighbours.
            ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Machines"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            COANoTextBox = New NonMaskedTextBox With {.Name = "COANoTextBox", .Height = 23}
            COANoTextBox.ControlPermissions.SecurityGroup = "Machines"
            COANoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            COANoTextBox_Label = New Label With {.Caption = "COA Number:"}
            COANoTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Only the design permission type is set on this combo box; its item list and selected
            ' value are not filled in this class.
            DefaultEngineerUIDComboBox = New ComboBox With {.Name = "DefaultEngineerUIDComboBox", .Height = 23}
            DefaultEngineerUIDComboBox.ControlPermissions.SecurityGroup = "Machines"
            DefaultEngineerUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            DefaultEngineerUIDComboBox_Label = New Label With {.Caption = "Default Engineer:"}
            DefaultEngineerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' The format string gives a two-digit day, abbreviated month name and four-digit year,
            ' which differs from the numeric day/month/year format on the date pickers; the same
            ' format is used on the transfer date box.
            InstallationDateTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "InstallationDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
            InstallationDateTextBox.ControlPermissions.SecurityGroup = "Machines"
            InstallationDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            InstallationDateTextBox_Label = New Label With {.Caption = "Installation Date:"}
            InstallationDateTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' One of only a few text fields given a MaxLength (200 here, 50 on the PO box, 250000
            ' on specification details); the other text boxes set no limit in this class.
            InstallationPackTextBox = New NonMaskedTextBox With {.Name = "InstallationPackTextBox", .MaxLength = 200, .Height = 23}
            InstallationPackTextBox.ControlPermissions.SecurityGroup = "Machines"
            InstallationPackTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            InstallationPackTextBox_Label = New Label With {.Caption = "Installation Pack:"}
            InstallationPackTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' The minimum, maximum and format here match the warranty start and end pickers
            ' exactly, so a change to one picker's range should be copied to all three to keep
            ' them consistent.
            InstallationPackSentDateDatePicker = New DatePicker With {.Name = "InstallationPackSentDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            InstallationPackSentDateDatePicker.ControlPermissions.SecurityGroup = "Machines"
            InstallationPackSentDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            InstallationPackSentDateDatePicker_Label = New Label With {.Caption = "Sent Date:"}
            InstallationPackSentDateDatePicker_Label.ControlPermissions.SecurityGroup = "Machines"

            LadderTextBox = New NonMaskedTextBox With {.Name = "LadderTextBox", .Height = 23}
            LadderTextBox.ControlPermissions.SecurityGroup = "Machines"
            LadderTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            LadderTextBox_Label = New Label With {.Caption = "Ladder:"}
            LadderTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Editable by design like the engineer combo box, and again no items are loaded here.
            MachineControlSystemIDComboBox = New ComboBox With {.Name = "MachineControlSystemIDComboBox", .Height = 23}
            MachineControlSystemIDComboBox.ControlPermissions.SecurityGroup = "Machines"
            MachineControlSystemIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MachineControlSystemIDComboBox_Label = New Label With {.Caption = "Control System:"}
            MachineControlSystemIDComboBox_Label.ControlPermissions.SecurityGroup = "Machines"

            MachineModelNumberTextBox = New NonMaskedTextBox With {.Name = "MachineModelNumberTextBox", .Height = 23}
            MachineModelNumberTextBox.ControlPermissions.SecurityGroup = "Machines"
            MachineModelNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MachineModelNumberTextBox_Label = New Label With {.Caption = "Machine Model:"}
            MachineModelNumberTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            MachineRangeNameTextBox = New NonMaskedTextBox With {.Name = "MachineRangeNameTextBox", .Height = 23}
            MachineRangeNameTextBox.ControlPermissions.SecurityGroup = "Machines"
            MachineRangeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MachineRangeNameTextBox_Label = New Label With {.Caption = "Machine Range:"}
            MachineRangeNameTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            MainASoftwareTextBox = New NonMaskedTextBox With {.Name = "MainASoftwareTextBox", .Height = 23}
            MainASoftwareTextBox.ControlPermissions.SecurityGroup = "Machines"
            MainASoftwareTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MainASoftwareTextBox_Label = New Label With {.Caption = "Main A Software:"}
            MainASoftwareTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            MainBSoftwareTextBox = New NonMaskedTextBox With {.Name = "MainBSoftwareTextBox", .Height = 23}
            MainBSoftwareTextBox.ControlPermissions.SecurityGroup = "Machines"
            MainBSoftwareTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MainBSoftwareTextBox_Label = New Label With {.Caption = "Main B Software:"}
            MainBSoftwareTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Editable by design, with a 50-character limit, while the neighbouring NC and
            ' software fields are read-only.
            MazakPOTextBox = New NonMaskedTextBox With {.Name = "MazakPOTextBox", .MaxLength = 50, .Height = 23}
            MazakPOTextBox.ControlPermissions.SecurityGroup = "Machines"
            MazakPOTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MazakPOTextBox_Label = New Label With {.Caption = "Mazak PO No:"}
            MazakPOTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            NCControlUnitTextBox = New NonMaskedTextBox With {.Name = "NCControlUnitTextBox", .Height = 23}
            NCControlUnitTextBox.ControlPermissions.SecurityGroup = "Machines"
            NCControlUnitTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            NCControlUnitTextBox_Label = New Label With {.Caption = "NC Control Unit:"}
            NCControlUnitTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            NCModelTextBox = New NonMaskedTextBox With {.Name = "NCModelTextBox", .Height = 23}
            NCModelTextBox.ControlPermissions.SecurityGroup = "Machines"
            NCModelTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            NCModelTextBox_Label = New Label With {.Caption = "NC Model:"}
            NCModelTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            NCSerialNoTextBox = New NonMaskedTextBox With {.Name = "NCSerialNoTextBox", .Height = 23}
            NCSerialNoTextBox.ControlPermissions.SecurityGroup = "Machines"
            NCSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            NCSerialNoTextBox_Label = New Label With {.Caption = "NC Serial Number:"}
            NCSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            OEMNoTextBox = New NonMaskedTextBox With {.Name = "OEMNoTextBox", .Height = 23}
            OEMNoTextBox.ControlPermissions.SecurityGroup = "Machines"
            OEMNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            OEMNoTextBox_Label = New Label With {.Caption = "OEM Number:"}
            OEMNoTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            OrderNoTextBox = New NonMaskedTextBox With {.Name = "OrderNoTextBox", .Height = 23}
            OrderNoTextBox.ControlPermissions.SecurityGroup = "Machines"
            OrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            OrderNoTextBox_Label = New Label With {.Caption = "Order No:"}
            OrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            PreviousOwnerClientNameTextBox = New NonMaskedTextBox With {.Name = "PreviousOwnerClientNameTextBox", .Height = 23}
            PreviousOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Machines"
            PreviousOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            PreviousOwnerClientNameTextBox_Label = New Label With {.Caption = "Previous Owner:"}
            PreviousOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            SaleTypeNameTextBox = New NonMaskedTextBox With {.Name = "SaleTypeNameTextBox", .Height = 23}
            SaleTypeNameTextBox.ControlPermissions.SecurityGroup = "Machines"
            SaleTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SaleTypeNameTextBox_Label = New Label With {.Caption = "Sale Type:"}
            SaleTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            SerialNoTextBox = New NonMaskedTextBox With {.Name = "SerialNoTextBox", .Height = 23}
            SerialNoTextBox.ControlPermissions.SecurityGroup = "Machines"
            SerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SerialNoTextBox_Label = New Label With {.Caption = "Serial No:"}
            SerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Multiline with a 250000-character limit, yet it is given the same 23-pixel height as
            ' the single-line boxes; no other size is set in this class.
            SpecificationDetailsTextBox = New NonMaskedTextBox With {.Name = "SpecificationDetailsTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            SpecificationDetailsTextBox.ControlPermissions.SecurityGroup = "Machines"
            SpecificationDetailsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            SpecificationDetailsTextBox_Label = New Label With {.Caption = "Specification Details:"}
            SpecificationDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' The supplier row differs from the rest. It has an extra ">>" button flagged as a
            ' data action. Its text box is marked IsRequired, which the label echoes with a
            ' trailing "*". Unlike its neighbours, it sets no Height.
            SupplierIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
            SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Machines"
            SupplierIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "SupplierIDSelector"}
            SupplierIDSelector.ControlPermissions.SecurityGroup = "Machines"
            ' Read-only by design, so on this row the only control flagged as a data action is the
            ' ">>" button made above.
            SupplierIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SupplierIDSelector_Label = New Label With {.Caption = "Supplier: *"}
            SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Read-only by design and sharing the installation date's format, so both dates in the
            ' form display alike.
            TransferDateTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "TransferDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
            TransferDateTextBox.ControlPermissions.SecurityGroup = "Machines"
            TransferDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TransferDateTextBox_Label = New Label With {.Caption = "Transfer Date:"}
            TransferDateTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Editable by design, and it shares its range and format with the start-date picker
            ' below, which sets the other end of the warranty window.
            WarrantyEndDateDatePicker = New DatePicker With {.Name = "WarrantyEndDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            WarrantyEndDateDatePicker.ControlPermissions.SecurityGroup = "Machines"
            WarrantyEndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            WarrantyEndDateDatePicker_Label = New Label With {.Caption = "End Date:"}
            WarrantyEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Bounded from 0 to 2000000000 and limited to 9 typed characters. The "n0" format
            ' shows whole numbers with group separators and no decimals: in a culture that groups
            ' with commas, 1200 displays as 1,200.
            WarrantyPeriodTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "WarrantyPeriodTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            WarrantyPeriodTextBox.ControlPermissions.SecurityGroup = "Machines"
            WarrantyPeriodTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            WarrantyPeriodTextBox_Label = New Label With {.Caption = "Warranty Months:"}
            WarrantyPeriodTextBox_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Made last among the fields but with the same settings as the end-date picker, so the
            ' two warranty dates accept the same range.
            WarrantyStartDateDatePicker = New DatePicker With {.Name = "WarrantyStartDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            WarrantyStartDateDatePicker.ControlPermissions.SecurityGroup = "Machines"
            WarrantyStartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            WarrantyStartDateDatePicker_Label = New Label With {.Caption = "Start Date:"}
            WarrantyStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "Machines"

            ' Must come after MainTab is created, because the list is built from the MainTab value
            ' at this moment; "Main" matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")

            ' Runs last and depends on _cfg having been stored at the start, so any new controls
            ' the key handlers should see belong above this call.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region

    End Class
End Namespace
