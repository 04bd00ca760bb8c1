Imports CloudStreet.WinForms.Interfaces

Namespace ErrorLog.Editor
''' <summary>
''' Holds the read-only controls of one error log entry: when and where it was logged, its messages, the place in the program and the parameters of the call.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration handed to the constructor and held for the life of this object; being
    ''' ReadOnly, it cannot be replaced after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The title and subtitle labels are the two members here with Implements clauses for IFields;
    ''' View puts them in the two 32-high rows of the coloured header.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the two labels above, this one implements no IFields member, and the constructor
    ''' never creates it, so it stays Nothing until some caller assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Starts at 1045 on each new instance; as an Integer? it may also be set to Nothing.
    ''' </summary>
    Public Property [AppScreenID] As Integer? = 1045

    ''' <summary>
    ''' Created with Name "CancelButton" rather than the property name, so anything that looks the
    ''' button up by Name must use that string; View places it in the bottom button row after the
    ''' separator.
    ''' </summary>
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Nullable so that Nothing can mean no entry is identified; the constructor never sets it.
    ''' </summary>
    Public Property ErrorLogID As Integer? = Nothing

    ''' <summary>
    ''' Each value box from here down has a matching _Label property; View puts the label in a
    ''' 150-wide cell to the left of its box, one pair per row.
    ''' </summary>
    Public Property ErrorDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ErrorDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ErrorTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ErrorTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EventNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property EventNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property LoginNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property LoginNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property MachineNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property MachineNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ErrorNumberTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ErrorNumberTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UserErrorMessageTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property UserErrorMessageTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ErrorMessageTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ErrorMessageTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property DetailsTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DetailsTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ParameterTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ParameterTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ExceptionTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ExceptionTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Builds every control in one pass and applies the same rule to each of the eleven field
    ''' pairs: the text box gets SecurityGroup "System" and DesignPermissionType ReadOnly, while its
    ''' label gets only the SecurityGroup. The header labels and the close button get no permissions
    ''' set here. Every control exists once construction returns, so View can read them straight
    ''' away.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed; its white text from GetFont(14) sits on the application
        ' colour that View gives the header column.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Error Log Entry"}

        ' Gets a smaller font from GetFont(12) and yellow text but no caption, so it shows nothing
        ' until something sets Caption.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' Height 29 fits View's 40-high button row once that cell's 10 top padding is taken off,
        ' leaving 1 spare; DefaultTabStop is False.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' Single-line boxes are 23 high, matching View's 29-high rows less the 6 bottom padding on
        ' each cell (29 - 6 = 23).
        ErrorDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ErrorDateTimeTextBox",
            .Height = 23}
        ErrorDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
        ' ReadOnly is the design permission for every value box in this class, so these controls
        ' show an entry but offer no way to edit it.
        ErrorDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' Labels are given a caption but no Name, unlike their text boxes.
        ErrorDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Date/Time:"}
        ErrorDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ErrorTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ErrorTypeNameTextBox",
            .Height = 23}
        ErrorTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
        ErrorTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ErrorTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Error Type:"}
        ErrorTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        EventNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "EventNameTextBox",
            .Height = 23}
        EventNameTextBox.ControlPermissions.SecurityGroup = "System"
        EventNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        EventNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Event:"}
        EventNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        LoginNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "LoginNameTextBox",
            .Height = 23}
        LoginNameTextBox.ControlPermissions.SecurityGroup = "System"
        LoginNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        LoginNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Login:"}
        LoginNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        MachineNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "MachineNameTextBox",
            .Height = 23}
        MachineNameTextBox.ControlPermissions.SecurityGroup = "System"
        MachineNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        MachineNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Machine:"}
        MachineNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ErrorNumberTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ErrorNumberTextBox",
            .Height = 23}
        ErrorNumberTextBox.ControlPermissions.SecurityGroup = "System"
        ErrorNumberTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ErrorNumberTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Error Number:"}
        ErrorNumberTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' First of the five multi-line boxes; its Height stays 23 here although View gives its row
        ' 58, the height of two single rows.
        UserErrorMessageTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "UserErrorMessageTextBox",
            .Height = 23,
            .IsMultiLine = True}
        UserErrorMessageTextBox.ControlPermissions.SecurityGroup = "System"
        UserErrorMessageTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        UserErrorMessageTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "User Message:"}
        UserErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' View gives the error message the 87-high row, three single rows' worth.
        ErrorMessageTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ErrorMessageTextBox",
            .Height = 23,
            .IsMultiLine = True}
        ErrorMessageTextBox.ControlPermissions.SecurityGroup = "System"
        ErrorMessageTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ErrorMessageTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Error Message:"}
        ErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "System"

        DetailsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "DetailsTextBox",
            .Height = 23,
            .IsMultiLine = True}
        DetailsTextBox.ControlPermissions.SecurityGroup = "System"
        DetailsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' The caption reads "Place:" although the properties are named Details.
        DetailsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Place:"}
        DetailsTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ParameterTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ParameterTextTextBox",
            .Height = 23,
            .IsMultiLine = True}
        ParameterTextTextBox.ControlPermissions.SecurityGroup = "System"
        ParameterTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ParameterTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Parameters:"}
        ParameterTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The exception box gets the tallest row in View, 116, which is four single rows' worth.
        ExceptionTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ExceptionTextTextBox",
            .Height = 23,
            .IsMultiLine = True}
        ExceptionTextTextBox.ControlPermissions.SecurityGroup = "System"
        ExceptionTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' This is the last pair built; View lays out the eleven pairs in the same order in which
        ' they are created here.
        ExceptionTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Exception:"}
        ExceptionTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub
End Class
End Namespace
