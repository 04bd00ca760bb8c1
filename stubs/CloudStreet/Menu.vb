' Stand-in for the outside UI framework (CloudStreet.WinForms.Menu): sections, subsections and
' options become a menu strip (TopMenu) and a left-hand tree (LeftMenu); choosing an option raises
' OptionClick with its Name. Written from the callers in this repository; it is not the original
' framework.
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Menu

    Public MustInherit Class MenuItemBase
        Public Property Name As String
        ''' <summary>Caption in the top menu; a single &amp; marks the access key, &amp;&amp; shows one &amp;.</summary>
        Public Property TopCaption As String
        ''' <summary>Caption in the left menu (plain text).</summary>
        Public Property LeftCaption As String
        Public Property IsExcludeLeftMenu As Boolean
        Public Property ShortCutKeyMapping As Keys
        Public Property ShortCutKeyModifier As Keys
    End Class

    ''' <summary>Menu items in the order added, also found by Name.</summary>
    Public Class MenuList(Of T As MenuItemBase)
        Inherits List(Of T)

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Dim found = Find(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New KeyNotFoundException($"There is no menu item '{name}'.")
                Return found
            End Get
        End Property
    End Class

    Public Class MenuOption
        Inherits MenuItemBase
    End Class

    Public Class MenuSubSection
        Inherits MenuItemBase

        Friend ReadOnly Options As New List(Of MenuOption)

        Public Sub AddMenuOption(menuOption As MenuOption)
            Options.Add(menuOption)
        End Sub
    End Class

    Public Class MenuSection
        Inherits MenuItemBase

        ''' <summary>Subsections and options directly under the section, in the order added.</summary>
        Friend ReadOnly Children As New List(Of MenuItemBase)
        Public ReadOnly Property MenuSubSections As New MenuList(Of MenuSubSection)

        Public Sub AddSubSection(subSection As MenuSubSection)
            MenuSubSections.Add(subSection)
            Children.Add(subSection)
        End Sub

        Public Sub AddMenuOption(menuOption As MenuOption)
            Children.Add(menuOption)
        End Sub
    End Class

    ''' <summary>The main window's menu strip.</summary>
    Public Class TopMenu
        Private _sections As New List(Of MenuSection)

        Public Event OptionClick(sender As Object, optionName As String)

        Public Sub New()
            ControlPermissions = New ControlPermissions(Sub(permission) ControlPermissions.ApplyToControl(Strip, permission))
        End Sub

        Public ReadOnly Property ControlPermissions As ControlPermissions
        Friend ReadOnly Property Strip As New MenuStrip With {.Dock = DockStyle.Top}

        ''' <summary>The options the menu shows, in menu order.</summary>
        Public ReadOnly Property MenuOptions As IEnumerable(Of MenuOption)
            Get
                Return _sections.SelectMany(Function(s) s.Children).SelectMany(Function(c) If(TryCast(c, MenuSubSection)?.Options, New List(Of MenuOption) From {DirectCast(c, MenuOption)}))
            End Get
        End Property

        Public Sub Create(sections As MenuList(Of MenuSection))
            Strip.Items.Clear()
            _sections = sections.ToList()
            For Each section In sections
                ' A section's caption is shown as written; its key is ShortCutKeyModifier + ShortCutKeyMapping.
                Dim top As New ToolStripMenuItem(If(section.TopCaption, "").Replace("&", "&&"))
                For Each child In section.Children
                    Dim subSection = TryCast(child, MenuSubSection)
                    If subSection Is Nothing Then
                        top.DropDownItems.Add(NewOption(DirectCast(child, MenuOption)))
                        Continue For
                    End If
                    Dim item As New ToolStripMenuItem(subSection.TopCaption)
                    For Each menuOption In subSection.Options
                        item.DropDownItems.Add(NewOption(menuOption))
                    Next
                    top.DropDownItems.Add(item)
                Next
                Strip.Items.Add(top)
            Next
        End Sub

        Private Function NewOption(menuOption As MenuOption) As ToolStripMenuItem
            Dim item As New ToolStripMenuItem(menuOption.TopCaption)
            If menuOption.ShortCutKeyMapping <> Keys.None Then item.ShortcutKeys = menuOption.ShortCutKeyModifier Or menuOption.ShortCutKeyMapping
            Dim name = menuOption.Name
            AddHandler item.Click, Sub(s, e) RaiseEvent OptionClick(Me, name)
            Return item
        End Function

        ''' <summary>Opens the section whose key was pressed; True when one was.</summary>
        Friend Function ProcessKey(keyData As Keys) As Boolean
            If Not Strip.Enabled Then Return False
            For i = 0 To _sections.Count - 1
                Dim section = _sections(i)
                If section.ShortCutKeyMapping <> Keys.None AndAlso keyData = (section.ShortCutKeyModifier Or section.ShortCutKeyMapping) Then
                    DirectCast(Strip.Items(i), ToolStripMenuItem).ShowDropDown()
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>The main window's left-hand menu tree (items marked IsExcludeLeftMenu are left out).</summary>
    Public Class LeftMenu
        Public Event OptionClick(sender As Object, optionName As String)

        Public Sub New()
            ControlPermissions = New ControlPermissions(Sub(permission) ControlPermissions.ApplyToControl(Tree, permission))
            AddHandler Tree.NodeMouseClick, Sub(s, e) Choose(e.Node)
            AddHandler Tree.KeyDown, Sub(s, e)
                                         If e.KeyCode = Keys.Enter Then Choose(Tree.SelectedNode)
                                     End Sub
        End Sub

        Public ReadOnly Property ControlPermissions As ControlPermissions
        Friend ReadOnly Property Tree As New TreeView With {.Dock = DockStyle.Left, .Width = 200, .HideSelection = False}

        Public Sub Create(sections As MenuList(Of MenuSection))
            Tree.Nodes.Clear()
            For Each section In sections.Where(Function(s) Not s.IsExcludeLeftMenu)
                Dim sectionNode = Tree.Nodes.Add(section.LeftCaption)
                For Each child In section.Children.Where(Function(c) Not c.IsExcludeLeftMenu)
                    Dim subSection = TryCast(child, MenuSubSection)
                    If subSection Is Nothing Then
                        sectionNode.Nodes.Add(New TreeNode(child.LeftCaption) With {.Tag = child.Name})
                        Continue For
                    End If
                    Dim subNode = sectionNode.Nodes.Add(subSection.LeftCaption)
                    For Each menuOption In subSection.Options.Where(Function(o) Not o.IsExcludeLeftMenu)
                        subNode.Nodes.Add(New TreeNode(menuOption.LeftCaption) With {.Tag = menuOption.Name})
                    Next
                Next
            Next
            Tree.ExpandAll()
        End Sub

        Private Sub Choose(node As TreeNode)
            If node?.Tag IsNot Nothing Then RaiseEvent OptionClick(Me, CStr(node.Tag))
        End Sub
    End Class

End Namespace
