' Stand-in for the outside UI framework (CloudStreet.WinForms): permission types, the permissions
' every control carries, the user's security context and the framework settings. Written from the
' callers in this repository; it is not the original framework.
Imports System.Diagnostics
Imports System.Windows.Forms

Namespace CloudStreet.WinForms.Security

    ''' <summary>
    ''' The states a control can be in. The order is meant: a higher value allows more, so the lowest
    ''' of several layers wins, and "at least ReadOnly" means shown and readable.
    ''' </summary>
    Public Enum PermissionType
        None = 0
        Hidden = 1
        Disabled = 2
        [ReadOnly] = 3
        Enabled = 4
    End Enum

    ''' <summary>
    ''' The permission layers of one control, grid column, tab or menu. CurrentPermissionType is the
    ''' lowest layer that is set, limited by the user's permission for SecurityGroup;
    ''' ApplyPermissionType makes it real on the element.
    ''' </summary>
    Public Class ControlPermissions
        Private ReadOnly _apply As Action(Of PermissionType)

        Public Sub New(apply As Action(Of PermissionType))
            _apply = apply
        End Sub

        Public Property SecurityGroup As String
        ' A permission layer takes effect as soon as it is set.
        Public Property DesignPermissionType As PermissionType
            Get
                Return _layers(0)
            End Get
            Set(value As PermissionType)
                SetLayer(0, value)
            End Set
        End Property
        Public Property ModalPermissionType As PermissionType
            Get
                Return _layers(1)
            End Get
            Set(value As PermissionType)
                SetLayer(1, value)
            End Set
        End Property
        Public Property StatePermissionType As PermissionType
            Get
                Return _layers(2)
            End Get
            Set(value As PermissionType)
                SetLayer(2, value)
            End Set
        End Property
        Public Property DependencyPermissionType As PermissionType
            Get
                Return _layers(3)
            End Get
            Set(value As PermissionType)
                SetLayer(3, value)
            End Set
        End Property
        Public Property RuntimePermissionType As PermissionType
            Get
                Return _layers(4)
            End Get
            Set(value As PermissionType)
                SetLayer(4, value)
            End Set
        End Property
        Private ReadOnly _layers(4) As PermissionType

        Private Sub SetLayer(index As Integer, value As PermissionType)
            _layers(index) = value
            ApplyPermissionType()
        End Sub

        ''' <summary>The user's permission for SecurityGroup; Enabled when there is no group or no user.</summary>
        Private ReadOnly Property SecurityPermissionType As PermissionType
            Get
                If String.IsNullOrEmpty(SecurityGroup) OrElse Settings.WFSV.CurrentUser Is Nothing Then Return PermissionType.Enabled
                Return Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(SecurityGroup, False)
            End Get
        End Property

        Public ReadOnly Property CurrentPermissionType As PermissionType
            Get
                Dim result = PermissionType.Enabled
                For Each layer In _layers
                    If layer <> PermissionType.None AndAlso layer < result Then result = layer
                Next
                Dim security = SecurityPermissionType
                If security <> PermissionType.None AndAlso security < result Then result = security
                Return result
            End Get
        End Property

        Public ReadOnly Property IsModal As Boolean
            Get
                Return ModalPermissionType <> PermissionType.None
            End Get
        End Property

        Public ReadOnly Property HasWritePermission As Boolean
            Get
                Return SecurityPermissionType = PermissionType.Enabled
            End Get
        End Property

        Public Sub ResetState()
            StatePermissionType = PermissionType.None
        End Sub

        Public Sub ApplyPermissionType()
            _apply?.Invoke(CurrentPermissionType)
        End Sub

        ''' <summary>The usual way a Control shows a permission: Hidden hides it, Disabled/ReadOnly disable it.</summary>
        Friend Shared Sub ApplyToControl(control As Control, permission As PermissionType, Optional allowsReadOnly As Boolean = False)
            control.Visible = permission <> PermissionType.Hidden
            control.Enabled = permission = PermissionType.Enabled OrElse (allowsReadOnly AndAlso permission = PermissionType.ReadOnly)
        End Sub
    End Class

    ''' <summary>The user's permission per security group, filled by the program from the database.</summary>
    Public Class SecurityContext
        Public ReadOnly Property Permissions As New Dictionary(Of String, PermissionType)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>A group the user holds no permission for gives Hidden (or throws when isThrowIfMissing).</summary>
        Public Function GetPermissionType(securityGroup As String, isThrowIfMissing As Boolean) As PermissionType
            Dim permission As PermissionType
            If securityGroup IsNot Nothing AndAlso Permissions.TryGetValue(securityGroup, permission) Then Return permission
            If isThrowIfMissing Then Throw New KeyNotFoundException($"No permission for security group '{securityGroup}'.")
            Return PermissionType.Hidden
        End Function
    End Class

    Public Class CurrentUser
        Public Property UserID As Integer
        Public Property DisplayName As String
        Public Property UserRole As String
        Public Property UserRoleID As Integer
        Public Property DatabaseID As Integer
        Public ReadOnly Property SecurityContext As New SecurityContext
    End Class

End Namespace

Namespace CloudStreet.WinForms.Settings

    Public NotInheritable Class WFSV
        Private Sub New()
        End Sub

        ''' <summary>While True, the events the framework controls raise reach no handler.</summary>
        Public Shared Property IsSuppressEvents As Boolean
        Public Shared Property IsAutoCollapseFilterPanel As Boolean
        Public Shared Property CurrentUser As Security.CurrentUser
    End Class

End Namespace

Namespace CloudStreet.WinForms.Interfaces

    ''' <summary>What every screen's Fields class has.</summary>
    Public Interface IFields
        Property HeaderPanelTitleLabel As Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    End Interface

    ''' <summary>What every screen's SpawnParameters class has.</summary>
    Public Interface ISpawnParameters
        Property HasSpawnCallValue As Boolean
        Property HasVisibleFilterSpawnCallValue As Boolean
    End Interface

End Namespace

Namespace CloudStreet.WinForms.Constants

    Public Enum UserInteractionType
        None = 0
        Entry = 1
        Grid = 2
        Both = 3
    End Enum

    ''' <summary>Ids of the standard panels of a screen view (ViewColumn.Id / LayoutPanel.Id).</summary>
    Public Module View
        Public Const SCREEN_PANEL As String = "SCREEN_PANEL"
        Public Const HEADER_PANEL As String = "HEADER_PANEL"
        Public Const FILTER_PANEL As String = "FILTER_PANEL"
        Public Const EXPANDED_FILTER_PANEL As String = "EXPANDED_FILTER_PANEL"
        Public Const COLLAPSED_FILTER_PANEL As String = "COLLAPSED_FILTER_PANEL"
        Public Const CONTENT_PANEL As String = "CONTENT_PANEL"
    End Module

End Namespace

Namespace CloudStreet.WinForms.Helpers

    Public NotInheritable Class MessageBoxHelper
        Private Sub New()
        End Sub

        ''' <summary>Shows the message with an OK button.</summary>
        Public Shared Function ShowOK(message As String, Optional AbortAndCloseScreen As Boolean = False) As DialogResult
            Return MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Function

        ''' <summary>Asks a Yes/No question; isDefaultYes False makes No the default button.</summary>
        Public Shared Function ShowYesNo(message As String, Optional isDefaultYes As Boolean = True) As DialogResult
            Return MessageBox.Show(message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, If(isDefaultYes, MessageBoxDefaultButton.Button1, MessageBoxDefaultButton.Button2))
        End Function
    End Class

    Public NotInheritable Class MainFormHelpers
        Private Sub New()
        End Sub

        ''' <summary>Opens a file (e.g. a report just written) with the program the system uses for it (Mono hands it to xdg-open).</summary>
        Public Shared Sub ViewItem(filePath As String)
            Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
        End Sub
    End Class

    Public NotInheritable Class StyleHelper
        Private Sub New()
        End Sub

        Public Shared Function GetFont(Optional size As Single = 8.25F, Optional isBold As Boolean = False, Optional isItalic As Boolean = False) As Font
            Return New Font("Segoe UI", size, If(isBold, FontStyle.Bold, FontStyle.Regular))
        End Function
    End Class

End Namespace

Namespace Telerik.WinControls.UI

    Public Enum PinnedColumnPosition
        None = 0
        Left = 1
        Right = 2
    End Enum

End Namespace
