Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Address.Editor
''' <summary>
''' Holds the controls of the address editor, built once in the constructor: the lines of one
''' address (the columns of the Address silo) and the Save, Close and postcode map buttons.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored for the screen; the constructor builds the controls without reading it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The two header labels required by IFields are created in the constructor;
    ''' HeaderPanelUserInfoLabel is not created there.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' MainSaveButton, MainCancelButton and Main_ExtPostcodeMapButton have their permissions driven
    ''' by BusinessLogic.Main_RefreshControlPermissions and RefreshState.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_ExtPostcodeMapButton As Button

    ''' <summary>
    ''' The address being edited; after a save the caller reads the saved address's ID here.
    ''' </summary>
    Public Property AddressID As Integer? = Nothing

    ''' <summary>
    ''' Only the first address line has a label; Address2TextBox and Address3TextBox have none of
    ''' their own.
    ''' </summary>
    Public Property Address1TextBox_Label As Label
    Public Property Address1TextBox As NonMaskedTextBox

    Public Property Address2TextBox As NonMaskedTextBox

    Public Property Address3TextBox As NonMaskedTextBox

    Public Property TownTextBox_Label As Label
    Public Property TownTextBox As NonMaskedTextBox

    Public Property CountyTextBox_Label As Label
    Public Property CountyTextBox As NonMaskedTextBox

    Public Property PostcodeTextBox_Label As Label
    Public Property PostcodeTextBox As NonMaskedTextBox

    Public Property CountryTextBox_Label As Label
    Public Property CountryTextBox As NonMaskedTextBox
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title is fixed as "Address"; the subtitle has no caption set here.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Address"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' Configuration.IsCancelButtonActive compares against the Name "CancelButton". The &Close
        ' caption gives the Alt+C mnemonic that KeyDown also handles, and it changes to &Cancel
        ' while the address is dirty.
        MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}

        ' DefaultTabStop is False on both main buttons, so tabbing goes through the text boxes.
        ' Save starts disabled until an edit marks the address dirty.
        MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Save"}
        ' Every control on this screen is placed in the same "Contacts" security group.
        MainSaveButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Opens a map of the saved postcode, so it is no data action.
        Main_ExtPostcodeMapButton = New Button With {.Name = "ExtPostcodeMap", .Height = 23, .Caption = "&Map"}
        Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Contacts"

        Address1TextBox = New NonMaskedTextBox With {.Name = "Address1TextBox", .Height = 23, .MaxLength = 100}
        Address1TextBox.ControlPermissions.SecurityGroup = "Contacts"
        ' Each text box gets an Enabled design permission. The labels and buttons set none here;
        ' the buttons get theirs from the modal and state levels.
        Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        Address1TextBox_Label = New Label With {.Caption = "Address:"}
        Address1TextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        Address2TextBox = New NonMaskedTextBox With {.Name = "Address2TextBox", .Height = 23, .MaxLength = 100}
        Address2TextBox.ControlPermissions.SecurityGroup = "Contacts"
        Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        Address3TextBox = New NonMaskedTextBox With {.Name = "Address3TextBox", .Height = 23, .MaxLength = 100}
        Address3TextBox.ControlPermissions.SecurityGroup = "Contacts"
        Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        TownTextBox = New NonMaskedTextBox With {.Name = "TownTextBox", .Height = 23, .MaxLength = 100}
        TownTextBox.ControlPermissions.SecurityGroup = "Contacts"
        TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        TownTextBox_Label = New Label With {.Caption = "Town:"}
        TownTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        CountyTextBox = New NonMaskedTextBox With {.Name = "CountyTextBox", .Height = 23, .MaxLength = 100}
        CountyTextBox.ControlPermissions.SecurityGroup = "Contacts"
        CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        CountyTextBox_Label = New Label With {.Caption = "County:"}
        CountyTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' The postcode allows 20 characters; every other line allows 100.
        PostcodeTextBox = New NonMaskedTextBox With {.Name = "PostcodeTextBox", .Height = 23, .MaxLength = 20}
        PostcodeTextBox.ControlPermissions.SecurityGroup = "Contacts"
        PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        PostcodeTextBox_Label = New Label With {.Caption = "Postcode:"}
        PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        CountryTextBox = New NonMaskedTextBox With {.Name = "CountryTextBox", .Height = 23, .MaxLength = 100}
        CountryTextBox.ControlPermissions.SecurityGroup = "Contacts"
        CountryTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        CountryTextBox_Label = New Label With {.Caption = "Country:"}
        CountryTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

    End Sub
End Class
End Namespace
