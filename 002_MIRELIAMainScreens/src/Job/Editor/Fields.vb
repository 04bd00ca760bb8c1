' Creates and holds the controls and values for a job editor screen. The controls are the header
' labels, the close and save buttons, and label and input pairs for client, commencement date,
' call type and machine. The constructor stores the configuration, builds those controls and sets
' their captions, sizes and required flags. It puts the save button, the ">>" button and every
' input and label pair in the "Jobs" security group. The plain field-definition properties start
' as Nothing, and the constructor does not touch them.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces

Namespace Job.Editor
    Public Class Fields
        Implements IFields

#Region " Private Members "
        ''' <summary>
        ''' Set once in the constructor and cannot be replaced after that.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

        ' Core Fields
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' This label is not part of IFields, and the constructor does not create it, so it stays
        ''' Nothing until something assigns it.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Default screen identifier. Callers can reassign it.
        ''' </summary>
        Property AppScreenID As Integer? = 1023
        ''' <summary>
        ''' The constructor assigns both buttons, so they are not Nothing after construction.
        ''' </summary>
        Property MainCancelButton As Button
        Property MainSaveButton As Button

        ' Field Definitions
        Property ClientOrderNumber As String = Nothing
        Property COANo As String = Nothing
        Property GeneralComments As String = Nothing
        Property IsComplete As Boolean? = Nothing
        Property IsJobClosed As Boolean? = Nothing
        Property IsRepair As Boolean? = Nothing
        Property IsSoftwareUpgrade As Boolean? = Nothing
        Property IsWarranty As Boolean? = Nothing
        Property JobClosedByUID As Integer? = Nothing
        Property JobClosedDate As DateTime? = Nothing
        Property JobID As Integer? = Nothing
        Property Ladder As String = Nothing
        Property MainASoftware As String = Nothing
        Property MainBSoftware As String = Nothing
        Property NCControlUnit As String = Nothing
        Property NCModel As String = Nothing
        Property NCSerialNo As String = Nothing
        Property Notes As String = Nothing
        Property OEMNo As String = Nothing
        Property WarrantyEndDate As DateTime? = Nothing
        Property WarrantyStartDate As DateTime? = Nothing

        ' ClientID
        Property ClientIDSelector_Label As Label
        Property ClientIDSelector As NonMaskedTextBox
        Property ClientIDSelector_Button As Button
        ''' <summary>
        ''' No initializer, so this stays Nothing until it is set. It is separate from the
        ''' ClientIDSelector text box and is not tied to it here.
        ''' </summary>
        Property ClientID As Integer?

        ' JobDate
        Property JobDateDatePicker_Label As Label
        Property JobDateDatePicker As DatePicker

        ' JobTypeID
        Property JobTypeIDComboBox_Label As Label
        Property JobTypeIDComboBox As ComboBoxes.ComboBox

        ' MachineID
        Property MachineIDComboBox_Label As Label
        Property MachineIDComboBox As ComboBoxes.ComboBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a fixed caption. The subtitle is styled smaller and in yellow
            ' but has no caption, so it shows nothing until one is assigned.
            HeaderPanelTitleLabel = New Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Add New Service Call"}
            HeaderPanelSubTitleLabel = New Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            ' Both buttons share a height of 29 and are left out of default tab stops. Only the
            ' save button is marked as a data action and placed in the "Jobs" security group. The
            ' close button is not.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

            ' The ">>" button sits beside the client text box and, like the save button, is a data
            ' action in the "Jobs" group.
            ClientIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Jobs"
            ClientIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
            ClientIDSelector.ControlPermissions.SecurityGroup = "Jobs"
            ' The client selector is the only input given ReadOnly. The date, call type and
            ' machine inputs are Enabled.
            ClientIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Each label caption that ends in "*" belongs to an input created with IsRequired =
            ' True.
            ClientIDSelector_Label = New Label With {.Caption = "Client: *"}
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' The range is given as strings from 01/01/1900 to 01/01/2050. The format shows day
            ' before month, so 5 March 2024 displays as 05/03/2024.
            JobDateDatePicker = New DatePicker With {.Name = "JobDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            JobDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
            JobDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            JobDateDatePicker_Label = New Label With {.Caption = "Commencement Date: *"}
            JobDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Both combo boxes use height 23, matching the date picker, so the inputs line up in
            ' the layout.
            JobTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "JobTypeIDComboBox", .IsRequired = True, .Height = 23}
            JobTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
            JobTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            JobTypeIDComboBox_Label = New Label With {.Caption = "Call Type: *"}
            JobTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            MachineIDComboBox = New ComboBoxes.ComboBox With {.Name = "MachineIDComboBox", .IsRequired = True, .Height = 23}
            MachineIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
            MachineIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            MachineIDComboBox_Label = New Label With {.Caption = "Machine: *"}
            MachineIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        End Sub


    End Class
End Namespace
