Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces

Namespace Job.Editor
    ''' <summary>
    ''' Holds the service call's values and builds the editor's labelled input controls. Every input
    ''' and label is placed in the "Jobs" security group.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Private Members "
        Private ReadOnly _cfg As Configuration
#End Region

        ' Core Fields
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Default screen identifier exposed through IFields. Callers can reassign it.
        ''' </summary>
        Property AppScreenID As Integer? = 1023 Implements IFields.AppScreenID
        Property MainCancelButton As Button Implements IFields.MainCancelButton
        Property MainSaveButton As Button Implements IFields.MainSaveButton

        ' Field Definitions
        Property ClientOrderNumber As String = Nothing Implements IFields.ClientOrderNumber
        Property COANo As String = Nothing Implements IFields.COANo
        Property GeneralComments As String = Nothing Implements IFields.GeneralComments
        Property IsComplete As Boolean? = Nothing Implements IFields.IsComplete
        Property IsJobClosed As Boolean? = Nothing Implements IFields.IsJobClosed
        Property IsRepair As Boolean? = Nothing Implements IFields.IsRepair
        Property IsSoftwareUpgrade As Boolean? = Nothing Implements IFields.IsSoftwareUpgrade
        Property IsWarranty As Boolean? = Nothing Implements IFields.IsWarranty
        Property JobClosedByUID As Integer? = Nothing Implements IFields.JobClosedByUID
        Property JobClosedDate As DateTime? = Nothing Implements IFields.JobClosedDate
        Property JobID As Integer? = Nothing Implements IFields.JobID
        Property Ladder As String = Nothing Implements IFields.Ladder
        Property MainASoftware As String = Nothing Implements IFields.MainASoftware
        Property MainBSoftware As String = Nothing Implements IFields.MainBSoftware
        Property NCControlUnit As String = Nothing Implements IFields.NCControlUnit
        Property NCModel As String = Nothing Implements IFields.NCModel
        Property NCSerialNo As String = Nothing Implements IFields.NCSerialNo
        Property Notes As String = Nothing Implements IFields.Notes
        Property OEMNo As String = Nothing Implements IFields.OEMNo
        Property WarrantyEndDate As DateTime? = Nothing Implements IFields.WarrantyEndDate
        Property WarrantyStartDate As DateTime? = Nothing Implements IFields.WarrantyStartDate

        ' ClientID
        Property ClientIDSelector_Label As Label Implements IFields.ClientIDSelector_Label
        Property ClientIDSelector As NonMaskedTextBox Implements IFields.ClientIDSelector
        Property ClientIDSelector_Button As Button Implements IFields.ClientIDSelector_Button
        ''' <summary>
        ''' The selected client's ID is held here, apart from the selector text box that displays
        ''' it.
        ''' </summary>
        Property ClientID As Integer? Implements IFields.ClientID

        ' JobDate
        Property JobDateDatePicker_Label As Label Implements IFields.JobDateDatePicker_Label
        Property JobDateDatePicker As DatePicker Implements IFields.JobDateDatePicker

        ' JobTypeID
        Property JobTypeIDComboBox_Label As Label Implements IFields.JobTypeIDComboBox_Label
        Property JobTypeIDComboBox As ComboBoxes.ComboBox Implements IFields.JobTypeIDComboBox

        ' MachineID
        Property MachineIDComboBox_Label As Label Implements IFields.MachineIDComboBox_Label
        Property MachineIDComboBox As ComboBoxes.ComboBox Implements IFields.MachineIDComboBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title caption is fixed to the add wording. The subtitle gets its font and colour
            ' here but no caption.
            HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Add New Service Call"}
            HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            ' Cancel is not marked as a data action and is given no security group here. Save is
            ' both a data action and in the "Jobs" group.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

            ' The ">>" button next to the client selector is a data action in the "Jobs" group.
            ClientIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Jobs"
            ClientIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
            ClientIDSelector.ControlPermissions.SecurityGroup = "Jobs"
            ' The client selector is the only input given EditableLookUp. The date, call type and
            ' machine inputs are Readable.
            ClientIDSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditableLookUp

            ' The trailing "*" in each caption marks a field whose control has IsRequired = True.
            ' Keep the two in step.
            ClientIDSelector_Label = New Label With {.Caption = "Client: *"}
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Both limit strings use 01 for day and month, so they mean the same date whether read
            ' day-first or month-first. Display is day-first, so 5 March 2024 shows as 05/03/2024.
            JobDateDatePicker = New DatePicker With {.Name = "JobDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            JobDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
            JobDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Readable
            JobDateDatePicker_Label = New Label With {.Caption = "Commencement Date: *"}
            JobDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Required call-type list. Its cached lookup data is checked through
            ' SCREENDATA.JobTypeIDComboBox_CACHEITEM.
            JobTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "JobTypeIDComboBox", .IsRequired = True, .Height = 23}
            JobTypeIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
            JobTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Readable
            JobTypeIDComboBox_Label = New Label With {.Caption = "Call Type: *"}
            JobTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Required machine list. Its cached lookup data is checked through
            ' SCREENDATA.MachineIDComboBox_CACHEITEM.
            MachineIDComboBox = New ComboBoxes.ComboBox With {.Name = "MachineIDComboBox", .IsRequired = True, .Height = 23}
            MachineIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
            MachineIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Readable
            MachineIDComboBox_Label = New Label With {.Caption = "Machine: *"}
            MachineIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

        End Sub


    End Class
End Namespace
