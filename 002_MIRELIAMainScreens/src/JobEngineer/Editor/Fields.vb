' Holds the editor's controls and the record's values as properties that DataBinder reads and
' writes. The constructor builds the header labels, the Close and Save buttons, and the required
' engineer combo box with its label. It places the Save button, the combo box and its label in the
' "Jobs" security group. The header title is fixed to "Add Engineer", and the subtitle has no
' caption. The IFields interface covers the header labels.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace JobEngineer.Editor
  Public Class Fields

    Implements IFields

#Region "Properties"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructor"

    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration

      Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add Engineer"}
      Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      ' The button is named "CancelButton" but captioned "&Close". Neither main button is a
      ' default tab stop.
      Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

      ' IsDataAction marks the button that triggers a save. Its permissions come from the "Jobs"
      ' security group.
      Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

      ' IsRequired matches the asterisk in the label's caption.
      Me.EngineerUIDComboBox = New ComboBox With {.Name = "EngineerUIDComboBox", .IsRequired = True, .Height = 23}
      Me.EngineerUIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
      ' This sets the design-time permission. DataBinder separately sets the dependency permission
      ' on each refresh.
      Me.EngineerUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
      Me.EngineerUIDComboBox_Label = New Label With {.Caption = "Engineer: *"}
      Me.EngineerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

    End Sub

#End Region

#Region "Controls"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not part of IFields and not created in the constructor.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 1024

    ' Control that triggers saves.
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#End Region

#Region "Fields"

    Public Property AcceptanceCustomerContactID As Integer? = Nothing
    Public Property CustomerRemarks As String = Nothing
    Public Property EngineerRemarks As String = Nothing
    ''' <summary>
    ''' Nullable so that an unloaded screen can hold Nothing. DataBinder sets both status flags to
    ''' False on first load of a new record.
    ''' </summary>
    Public Property IsMachineFullyOperational As Boolean? = Nothing
    Public Property IsSafetyFunctionsOperational As Boolean? = Nothing
    ''' <summary>
    ''' Nothing means the record has not been saved yet. DataBinder branches on this and fills it
    ''' from the save result.
    ''' </summary>
    Public Property JobEngineerID As Integer? = Nothing
    Public Property JobID As Integer? = Nothing
    Public Property ReportIssueDate As Date? = Nothing

    Public Property EngineerUIDComboBox_Label As Label
    Public Property EngineerUIDComboBox As ComboBox

#End Region

  End Class
End Namespace
