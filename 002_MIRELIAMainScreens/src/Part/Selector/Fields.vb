' Builds, in one constructor pass, the controls a part selector screen and its tabs share: header
' labels, footer buttons, a permission-tagged search box, the grid's column definitions and the
' grid itself. The columns are kept in shared properties of the nested Grid_Columns structure and
' assigned before the grid is created, because the grid is given that structure's type rather than
' the column objects. The filter, selection and flag properties are not filled in here and start
' empty or False until other code sets them.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Imports CloudStreet.WinForms.Helpers.ControlsHelper
Imports CloudStreet.WinForms.Helpers.StyleHelper

Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls

Imports CloudStreet.WinForms.Security

Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.TextBoxes

Imports Telerik.WinControls.UI

Namespace Part.Selector
''' <summary>
''' Only the two header labels are declared as IFields members; the buttons, search box, grid and
''' filter properties are public but not part of that interface.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Every control, column and the grid are created here and nowhere else in the class, so
    ''' anything reading them needs a constructed instance first.
    ''' </summary>
    Public Sub New(ByVal configuration As MIRELIA.Main.Screens.Part.Selector.Configuration)

        'Put the controls for the Selector here so they are properly shared with the Tabs

        'General Header Controls
        HeaderPanelTitleLabel = New Label With {
            .Font = GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Select Part"}
        ' The subtitle gets a font and colour but no caption, so it shows nothing until other code
        ' assigns its text.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = GetFont(12, False, False),
            .ForeColor = Color.Yellow}

        'General Footer Controls
        MainCancelButton = New Button With {
            .Caption = "&Cancel",
            .DefaultTabStop = False}
        ' Both footer buttons set DefaultTabStop to False, keeping them out of the default tab
        ' order while leaving them clickable through their accelerator keys.
        MainClearButton = New Button With {
            .Caption = "C&lear",
            .DefaultTabStop = False}

        'Facility Tab Controls
        SearchTextBox_Label = New Label With {
            .Caption = "Search:"}
        ' The label gets a design permission type but, unlike the text box below, no security
        ' group.
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        SearchTextBox = New NonMaskedTextBox With {
            .Name = "SearchTextBox"}
        ' The search box is the only control here given both a security group and a design
        ' permission, and it is the only one given a Name.
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        'Grid Columns
        Grid_Columns.IsActive = New GridColumn(
            Part_Search.Fields.ISACTIVE,
            ColumnType.CheckBox,
            Nothing,
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.Hidden,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Like IsActive above, this and the next three columns are Hidden, unpinned and have no
        ' caption or security group, so they are bound to Part_Search fields without being shown.
        Grid_Columns.MachineModelID = New GridColumn(
            Part_Search.Fields.MACHINEMODELID,
            ColumnType.Text,
            Nothing,
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.Hidden,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.OrderTypeID = New GridColumn(
            Part_Search.Fields.ORDERTYPEID,
            ColumnType.Text,
            Nothing,
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.Hidden,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Although hidden, PartID's field is the one passed to the grid below as its primary key.
        Grid_Columns.PartID = New GridColumn(
            Part_Search.Fields.PARTID,
            ColumnType.Text,
            Nothing,
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.Hidden,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.PartNameAndCode = New GridColumn(
            Part_Search.Fields.PARTNAMEANDCODE,
            ColumnType.Text,
            Nothing,
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.Hidden,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' PartCode is the first visible column: it has a caption, is ReadOnly, is restricted to
        ' the "Universal Full Access" group and stays pinned to the left while scrolling.
        Grid_Columns.PartCode = New GridColumn(
            Part_Search.Fields.PARTCODE,
            ColumnType.Text,
            "Part Code",
            Nothing,
            PinnedColumnPosition.Left,
            PermissionType.ReadOnly,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            "Universal Full Access",
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The separator uses a literal name instead of a Part_Search field, and its fourth
        ' argument of 5 is set on only one other column, the Select button with 55.
        Grid_Columns.PostSeparator100787 = New GridColumn(
            "PostSeparator100787",
            ColumnType.Separator,
            Nothing,
            5,
            PinnedColumnPosition.Left,
            PermissionType.ReadOnly,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            Nothing,
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' From here on, the visible data columns are ReadOnly, unpinned and share the same
        ' security group, differing only in field and caption.
        Grid_Columns.PartName = New GridColumn(
            Part_Search.Fields.PARTNAME,
            ColumnType.Text,
            "Part Description",
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.ReadOnly,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            "Universal Full Access",
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.ShortPartDetails = New GridColumn(
            Part_Search.Fields.SHORTPARTDETAILS,
            ColumnType.Text,
            "Part Details",
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.ReadOnly,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            "Universal Full Access",
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Remarks is the last data column before the button column, which is pinned on the right.
        Grid_Columns.ShortPartRemarks = New GridColumn(
            Part_Search.Fields.SHORTPARTREMARKS,
            ColumnType.Text,
            "Remarks",
            Nothing,
            PinnedColumnPosition.None,
            PermissionType.ReadOnly,
            False, False, False, False,
            Nothing, Nothing, Nothing,
            "Universal Full Access",
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is the only column that passes True in the first of the four flag arguments. It is
        ' also the only one with Enabled.
        Grid_Columns.SelectButton = New GridColumn(
            "GRID_SELECTBUTTON",
            ColumnType.Button,
            "Select",
            55,
            PinnedColumnPosition.Right,
            PermissionType.Enabled,
            True, False, False, False,
            Nothing, Nothing, Nothing,
            "Universal Full Access",
            ColumnSummaryType.None,
            Nothing, False, Nothing,
            ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Grid Tab Controls
        Grid = New Grid(
            "Grid",
            GetType(Grid_Columns),
            Part_Search.Fields.PARTID, 'Primary Key(s)
            PermissionType.Enabled,
            False, False, False, False, True, False,
            "Universal Full Access",
            False,
            Nothing, Nothing, Nothing,
            False, False)

    End Sub

#Region "General Header Controls"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

#End Region

#Region "General Footer Controls"

    ''' <summary>
    ''' The footer buttons are kept as plain properties outside IFields.
    ''' </summary>
    Public Property MainCancelButton As Button

    Public Property MainClearButton As Button

    ''' <summary>
    ''' Defaults to False and is never set in this class.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean

#End Region

#Region "Facility Tab Controls"

    Public Property SearchTextBox_Label As Label

    Public Property SearchTextBox As NonMaskedTextBox

#End Region

    ''' <summary>
    ''' Both selection values start as Nothing, and nothing in this class assigns them.
    ''' </summary>
    Public Property PartID As Integer? = Nothing

    Public Property PartNameAndCode As String = Nothing

#Region "Filter"

    ''' <summary>
    ''' The filter values are never populated by the constructor, so they stay Nothing or False
    ''' until set elsewhere.
    ''' </summary>
    Public Property Main_MachineModelIDFilter As Integer?

    Public Property Main_OrderTypeIDFilter As Integer?

    ''' <summary>
    ''' A plain Boolean defaulting to False, whereas the matching spawn parameter is nullable.
    ''' </summary>
    Public Property Main_IsActiveFilter As Boolean

#End Region

    Public Property Grid As Grid

    ''' <summary>
    ''' All members are Shared, so they belong to the type and not to a Fields instance: each new
    ''' Fields replaces the columns every earlier instance refers to.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property IsActive As GridColumn

        Public Shared Property MachineModelID As GridColumn

        Public Shared Property OrderTypeID As GridColumn

        Public Shared Property PartID As GridColumn

        Public Shared Property PartNameAndCode As GridColumn

        Public Shared Property PartCode As GridColumn

        Public Shared Property PostSeparator100787 As GridColumn

        Public Shared Property PartName As GridColumn

        Public Shared Property ShortPartDetails As GridColumn

        Public Shared Property ShortPartRemarks As GridColumn

        Public Shared Property SelectButton As GridColumn

    End Structure

    ''' <summary>
    ''' Never assigned in the constructor, so it stays Nothing unless other code sets it.
    ''' </summary>
    Public Property Grid_Label As Label

End Class
End Namespace
