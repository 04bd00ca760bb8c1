' Stand-in for the outside UI framework (CloudStreet.WinForms.Layout): a screen view described as
' sections, columns, rows and cells with Absolute/Percent sizes becomes nested TableLayoutPanels;
' panels, tab strips and the result of a dialog. Written from the callers in this repository; it is
' not the original framework.
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Layout.Views

    ''' <summary>A horizontal band of the view; its columns sit side by side.</summary>
    Public Class ViewSection
        Public Property Height As Integer = 100
        Public Property HeightSizeType As SizeType = SizeType.Percent
        Public ReadOnly Property ViewColumns As New List(Of ViewColumn)

        Public Sub AddViewColumn(column As ViewColumn)
            ViewColumns.Add(column)
        End Sub
    End Class

    ''' <summary>A column of a section; its rows sit one under the other. Id names its panel.</summary>
    Public Class ViewColumn
        Private _width As Integer = 100
        Friend Table As TableLayoutPanel
        Friend Index As Integer
        ''' <summary>The width the view was built with.</summary>
        Friend DesignWidth As Integer

        Public Property Id As String
        Public Property Padding As Padding
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property WidthSizeType As SizeType = SizeType.Percent
        Public ReadOnly Property ViewRows As New List(Of ViewRow)

        ''' <summary>The width; once the view is built a new width resizes the column on screen.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                If Table IsNot Nothing Then Table.ColumnStyles(Index) = New ColumnStyle(WidthSizeType, value)
            End Set
        End Property

        Public Sub AddViewRow(row As ViewRow)
            ViewRows.Add(row)
        End Sub
    End Class

    Public Class ViewRow
        Public Property Height As Integer = 100
        Public Property HeightSizeType As SizeType = SizeType.Percent
        Public Property ViewCells As New List(Of ViewCell)
    End Class

    ''' <summary>One control in a row; Padding is the space kept around it.</summary>
    Public Class ViewCell
        Public Property Control As Control
        Public Property Width As Integer = 100
        Public Property WidthSizeType As SizeType = SizeType.Percent
        Public Property Padding As Padding
    End Class

End Namespace

Namespace CloudStreet.WinForms.Layout.Panels

    ''' <summary>
    ''' A view built as TableLayoutPanels: one row per section, one column per ViewColumn, each
    ''' column a LayoutPanel of its rows (Id = the column's Id), each row a table of its cells.
    ''' </summary>
    Public Class LayoutPanel
        Inherits TableLayoutPanel

        Public Property Id As String
        ''' <summary>The column this panel was built from (Nothing for the panel of a whole view).</summary>
        Friend Property Column As Views.ViewColumn

        Public Sub New(sections As List(Of Views.ViewSection), Optional backColor As Color? = Nothing)
            Dock = DockStyle.Fill
            Margin = Padding.Empty
            If backColor.HasValue Then Me.BackColor = backColor.Value
            RowCount = sections.Count
            ColumnCount = 1
            ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            For i = 0 To sections.Count - 1
                Dim section = sections(i)
                RowStyles.Add(New RowStyle(section.HeightSizeType, section.Height))
                Dim table = NewTable(section.ViewColumns.Count, 1)
                For c = 0 To section.ViewColumns.Count - 1
                    Dim column = section.ViewColumns(c)
                    table.ColumnStyles.Add(New ColumnStyle(column.WidthSizeType, column.Width))
                    column.Table = table
                    column.DesignWidth = column.Width
                    column.Index = c
                    table.Controls.Add(New LayoutPanel(column), c, 0)
                Next
                table.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                Controls.Add(table, 0, i)
            Next
        End Sub

        Private Sub New(column As Views.ViewColumn)
            Me.Column = column
            Id = column.Id
            Dock = DockStyle.Fill
            Margin = Padding.Empty
            Padding = column.Padding
            If Not column.BackColor.IsEmpty Then BackColor = column.BackColor
            If Not column.ForeColor.IsEmpty Then ForeColor = column.ForeColor
            RowCount = column.ViewRows.Count
            ColumnCount = 1
            ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            For r = 0 To column.ViewRows.Count - 1
                Dim row = column.ViewRows(r)
                RowStyles.Add(New RowStyle(row.HeightSizeType, row.Height))
                Dim table = NewTable(row.ViewCells.Count, 1)
                For c = 0 To row.ViewCells.Count - 1
                    Dim cell = row.ViewCells(c)
                    table.ColumnStyles.Add(New ColumnStyle(cell.WidthSizeType, cell.Width))
                    If cell.Control IsNot Nothing Then
                        cell.Control.Dock = DockStyle.Fill
                        cell.Control.Margin = cell.Padding
                        table.Controls.Add(cell.Control, c, 0)
                    End If
                Next
                table.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                Controls.Add(table, 0, r)
            Next
            ' Rows of fixed heights keep them: the space left goes to an empty last row (a table
            ' would give it to the last row, whose label then sits in its middle).
            If column.ViewRows.Count > 0 AndAlso column.ViewRows.All(Function(row) row.HeightSizeType = SizeType.Absolute) Then
                RowCount += 1
                RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            End If
        End Sub

        Private Shared Function NewTable(columns As Integer, rows As Integer) As TableLayoutPanel
            Return New TableLayoutPanel With {.Dock = DockStyle.Fill, .Margin = Padding.Empty, .Padding = Padding.Empty,
                                              .ColumnCount = Math.Max(columns, 1), .RowCount = rows}
        End Function

        ''' <summary>This panel or the first panel inside it whose Id is id; Nothing when there is none.</summary>
        Public Function FindPanelById(id As String, Optional from As Control = Nothing) As LayoutPanel
            For Each found In FindAll(Me)
                If found.Id = id Then Return found
            Next
            Return Nothing
        End Function

        Private Shared Iterator Function FindAll(root As Control) As IEnumerable(Of LayoutPanel)
            If TypeOf root Is LayoutPanel Then Yield DirectCast(root, LayoutPanel)
            For Each child As Control In root.Controls
                For Each found In FindAll(child)
                    Yield found
                Next
            Next
        End Function

        ''' <summary>Scrolls the nearest scrolling container back to the top left.</summary>
        Public Sub ResetScrollbars()
            Dim c As Control = Me
            While c IsNot Nothing
                Dim scrollable = TryCast(c, ScrollableControl)
                If scrollable IsNot Nothing AndAlso scrollable.AutoScroll Then scrollable.AutoScrollPosition = Point.Empty
                c = c.Parent
            End While
        End Sub

        ''' <summary>The focused control inside this panel, or Nothing.</summary>
        Public ReadOnly Property ActiveControl As Control
            Get
                Dim form = FindForm()
                Dim active As Control = If(form Is Nothing, Nothing, form.ActiveControl)
                While TypeOf active Is ContainerControl AndAlso DirectCast(active, ContainerControl).ActiveControl IsNot Nothing AndAlso
                      TypeOf active IsNot Controls.Base.BaseControl
                    active = DirectCast(active, ContainerControl).ActiveControl
                End While
                If active IsNot Nothing AndAlso Contains(active) Then Return active
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>A scrolling panel holding a view, e.g. the content of a tab.</summary>
    Public Class Panel
        Inherits System.Windows.Forms.Panel

        Public Sub New(sections As List(Of Views.ViewSection), Optional backColor As Color? = Nothing, Optional padding As Padding? = Nothing)
            Dock = DockStyle.Fill
            Controls.Add(New LayoutPanel(sections, backColor))
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Layout.Tabs

    ''' <summary>A page of a TabStrip. Hidden takes it off the strip, Disabled greys its content.</summary>
    Public Class Tab
        Inherits TabPage

        Friend Strip As TabStrip

        Public Sub New()
            ControlPermissions = New ControlPermissions(AddressOf ApplyPermission)
            UseVisualStyleBackColor = True
        End Sub

        Public ReadOnly Property ControlPermissions As ControlPermissions

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Private Sub ApplyPermission(permission As PermissionType)
            Enabled = permission <> PermissionType.Disabled
            If Strip IsNot Nothing Then Strip.ShowTab(Me, permission <> PermissionType.Hidden)
        End Sub
    End Class

    ''' <summary>The tabs of a screen; TabDock is the control that shows them.</summary>
    Public Class TabStrip
        Private ReadOnly _tabs As List(Of Tab)
        Private ReadOnly _defaultTabName As String
        Private ReadOnly _dock As New TabDockControl
        Private _isSilent As Boolean

        Public Event TabChanged As EventHandler

        Public Sub New(tabs As List(Of Tab), defaultTabName As String)
            _tabs = tabs
            _defaultTabName = defaultTabName
            _dock.Dock = DockStyle.Fill
            For Each t In tabs
                t.Strip = Me
                _dock.TabPages.Add(t)
            Next
            AddHandler _dock.SelectedIndexChanged, Sub(s, e)
                                                       If Not _isSilent AndAlso Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TabChanged(Me, EventArgs.Empty)
                                                   End Sub
            AddHandler _dock.Selecting, Sub(s, e)
                                            If e.TabPage IsNot Nothing AndAlso Not e.TabPage.Enabled Then e.Cancel = True
                                        End Sub
        End Sub

        Public ReadOnly Property TabDock As Control
            Get
                Return _dock
            End Get
        End Property

        ''' <summary>The Name of the selected tab.</summary>
        Public ReadOnly Property SelectedTab As String
            Get
                Return _dock.SelectedTab?.Name
            End Get
        End Property

        Public Sub AddTabToTabDock(tabName As String, panel As Panels.Panel)
            Dim page = Find(tabName)
            page.Controls.Clear()
            page.Controls.Add(panel)
        End Sub

        Private Function Find(tabName As String) As Tab
            Dim page = _tabs.FirstOrDefault(Function(t) String.Equals(t.Name, tabName, StringComparison.OrdinalIgnoreCase))
            If page Is Nothing Then Throw New ArgumentException($"There is no tab '{tabName}'.", NameOf(tabName))
            Return page
        End Function

        Public Sub SelectTab(tabName As String)
            Dim page = Find(tabName)
            If _dock.TabPages.Contains(page) Then _dock.SelectedTab = page
        End Sub

        ''' <summary>Selects the default tab; isSilent selects it without raising TabChanged.</summary>
        Public Sub SelectDefaultTab(Optional isSilent As Boolean = False)
            _isSilent = isSilent
            Try
                SelectTab(_defaultTabName)
            Finally
                _isSilent = False
            End Try
        End Sub

        Public Sub SelectNext()
            Move(1)
        End Sub

        Public Sub SelectPrevious()
            Move(-1)
        End Sub

        Private Sub Move(stepBy As Integer)
            Dim count = _dock.TabPages.Count
            For i = 1 To count - 1
                Dim page = _dock.TabPages((_dock.SelectedIndex + stepBy * i + count * count) Mod count)
                If page.Enabled Then
                    _dock.SelectedTab = page
                    Return
                End If
            Next
        End Sub

        Public Sub SetCaption(tabName As String, caption As String)
            Find(tabName).Caption = caption
        End Sub

        Public Sub SuspendDrawing()
            _dock.SuspendLayout()
        End Sub

        Public Sub ResumeDrawing()
            _dock.ResumeLayout(True)
        End Sub

        ''' <summary>Ctrl+Tab / Ctrl+Shift+Tab on the strip go to the screen's SelectNext / SelectPrevious.</summary>
        Public Sub UseCustomKeyHandlers(configuration As Base.Configuration)
            _dock.Configuration = configuration
        End Sub

        ''' <summary>Puts a tab back in its place on the strip or takes it off.</summary>
        Friend Sub ShowTab(page As Tab, isShown As Boolean)
            If isShown = _dock.TabPages.Contains(page) Then Return
            ' Mono keeps the selected index, not the selected tab, when a tab before it comes or goes: the tab stays
            ' selected, and the strip's own changes raise no TabChanged (the screen's refresh would show and hide tabs again).
            Dim selected = _dock.SelectedTab
            Dim wasSilent = _isSilent
            _isSilent = True
            Try
                If Not isShown Then
                    _dock.TabPages.Remove(page)
                Else
                    Dim position = _tabs.IndexOf(page)
                    Dim index = 0
                    While index < _dock.TabPages.Count AndAlso _tabs.IndexOf(DirectCast(_dock.TabPages(index), Tab)) < position
                        index += 1
                    End While
                    _dock.TabPages.Insert(index, page)
                End If
                If selected IsNot Nothing AndAlso selected IsNot page AndAlso _dock.SelectedTab IsNot selected Then _dock.SelectedTab = selected
            Finally
                _isSilent = wasSilent
            End Try
        End Sub

        Private Class TabDockControl
            Inherits TabControl

            Public Configuration As Base.Configuration

            Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
                If Configuration IsNot Nothing AndAlso Configuration.ProcessTabKeys(keyData) Then Return True
                Return MyBase.ProcessCmdKey(msg, keyData)
            End Function
        End Class
    End Class

End Namespace

Namespace CloudStreet.WinForms.Layout.Screens

    ''' <summary>What a dialog hands back: how it was closed, its fields, and whether a save met a changed row version.</summary>
    Public Class ScreenResult
        Public Property Result As DialogResult
        Public Property Fields As Object
        Public Property HasRowVersionValidation As Boolean
    End Class

End Namespace
