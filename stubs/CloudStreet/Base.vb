' Stand-in for the outside UI framework (CloudStreet.WinForms.Base): the screen life cycle
' (Configuration), the main window base class that opens screens as tabs and dialogs as modal
' forms, and App.MainForm, the running main window. Written from the callers in this repository;
' it is not the original framework.
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Base

    Public NotInheritable Class App
        Private Sub New()
        End Sub

        ''' <summary>The running main window (the last BaseMainForm created).</summary>
        Public Shared Property MainForm As BaseMainForm
    End Class

    ''' <summary>
    ''' One screen. The framework calls Initialise(spawnParameters), GetScreenView, ApplyInitialPermissions
    ''' and ShowScreen when it opens it, Refresh when it comes back to the front, KeyDown for its keys and
    ''' SelectNext/SelectPrevious for Ctrl+Tab / Ctrl+Shift+Tab. A failing step calls SetAbortAndClose.
    ''' </summary>
    Public MustInherit Class Configuration

        Protected _fields As IFields

        Public MustOverride Sub Initialise(spawnParameters As ISpawnParameters)
        Public MustOverride Function GetScreenView() As LayoutPanel
        Public MustOverride Sub ApplyInitialPermissions()
        Public MustOverride Sub ShowScreen()
        Public MustOverride Sub Refresh()
        Public MustOverride Sub KeyDown(key As KeyEventArgs)
        Public MustOverride Sub SelectInitialControl()

        ''' <summary>Moves the focus to the next control of the screen.</summary>
        Public Overridable Sub SelectNext()
            ScreenWindow?.SelectNextControl(ScreenWindow.ActiveControl, True, True, True, True)
        End Sub

        Public Overridable Sub SelectPrevious()
            ScreenWindow?.SelectNextControl(ScreenWindow.ActiveControl, False, True, True, True)
        End Sub

        ''' <summary>Ctrl+Tab / Ctrl+Shift+Tab go to SelectNext / SelectPrevious; True when keyData was one of them.</summary>
        Friend Function ProcessTabKeys(keyData As Keys) As Boolean
            If keyData = (Keys.Control Or Keys.Tab) Then
                SelectNext()
            ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.Tab) Then
                SelectPrevious()
            Else
                Return False
            End If
            Return True
        End Function

        Public Property ScreenTitle As String
        Public Property DialogWidth As Integer = 600
        Public Property DialogHeight As Integer = 400
        Public Property IsContentShowing As Boolean
        Public Property HasRowVersionValidation As Boolean
        Public ReadOnly Property TabFilterEventTally As New TabFilterEventTally

        ''' <summary>The form of a screen opened with OpenDialog; Nothing for a screen in the main window.</summary>
        Public Property DialogForm As Form
            Get
                Return _dialogForm
            End Get
            Friend Set(value As Form)
                _dialogForm = value
            End Set
        End Property
        Private _dialogForm As Form

        ''' <summary>The window that shows this screen's view (ScreenPanel).</summary>
        Public Property ScreenWindow As ScreenWindow
            Get
                Return _screenWindow
            End Get
            Friend Set(value As ScreenWindow)
                _screenWindow = value
            End Set
        End Property
        Private _screenWindow As ScreenWindow

        ''' <summary>The control that had the focus when the user last left this screen.</summary>
        Public Property InitialControl As Control
            Get
                Return _initialControl
            End Get
            Friend Set(value As Control)
                _initialControl = value
            End Set
        End Property
        Private _initialControl As Control

        ''' <summary>The screen's fields (each screen also gives them its own Fields type).</summary>
        Public ReadOnly Property Fields As IFields
            Get
                Return _fields
            End Get
        End Property

#Region " Abort and close "
        Private _isAbortAndClose As Boolean

        Public ReadOnly Property IsAbortAndClose As Boolean
            Get
                Return _isAbortAndClose
            End Get
        End Property

        ''' <summary>The error category (the data layer's ErrorType), 0 when only an exception was given.</summary>
        Public ReadOnly Property AbortErrorType As Integer
        Public ReadOnly Property AbortMessage As String
        Public ReadOnly Property AbortException As Exception
        Public ReadOnly Property AbortParameterText As String
        Public ReadOnly Property AbortUserErrorMessage As String

        ''' <summary>Marks the screen to be closed because of an error, keeping what is known of it.</summary>
        Public Sub SetAbortAndClose(errorType As Integer, Optional message As String = Nothing, Optional ex As Exception = Nothing,
                                    Optional parameterText As String = Nothing, Optional userErrorMessage As String = Nothing,
                                    Optional data As Object = Nothing)
            _isAbortAndClose = True
            _AbortErrorType = errorType
            _AbortMessage = If(message, ex?.Message)
            _AbortException = ex
            _AbortParameterText = parameterText
            _AbortUserErrorMessage = userErrorMessage
        End Sub

        Public Sub SetAbortAndClose(ex As Exception)
            SetAbortAndClose(0, Nothing, ex)
        End Sub

        Public Sub ClearAbortAndClose()
            _isAbortAndClose = False
            _AbortErrorType = 0
            _AbortMessage = Nothing
            _AbortException = Nothing
            _AbortParameterText = Nothing
            _AbortUserErrorMessage = Nothing
        End Sub
#End Region

    End Class

    ''' <summary>Base of a screen's custom methods; Initialise is called when the screen sets them up.</summary>
    Public MustInherit Class CustomMethods
        Public Overridable Sub Initialise()
        End Sub
    End Class

    ''' <summary>Counts filter events in progress on a tab, so handlers can tell when they are nested.</summary>
    Public Class TabFilterEventTally
        Private _count As Integer

        Public Sub Increment()
            _count += 1
        End Sub

        Public Sub Decrement()
            If _count > 0 Then _count -= 1
        End Sub

        Public ReadOnly Property HasEvents As Boolean
            Get
                Return _count > 0
            End Get
        End Property
    End Class

    ''' <summary>The window (tab page content or dialog content) that shows one screen's view.</summary>
    Public Class ScreenWindow
        Inherits UserControl

        Friend ReadOnly Configuration As Configuration

        Friend Sub New(configuration As Configuration, screenPanel As LayoutPanel)
            Me.Configuration = configuration
            Me.ScreenPanel = screenPanel
            Name = configuration.GetType().FullName
            Dock = DockStyle.Fill
            Controls.Add(screenPanel)
            configuration.ScreenWindow = Me
        End Sub

        Public ReadOnly Property ScreenPanel As LayoutPanel
    End Class

    ''' <summary>The panels of the screen at the front of the main window.</summary>
    Public Class ScreenDock
        Private ReadOnly _form As BaseMainForm

        Friend Sub New(form As BaseMainForm)
            _form = form
        End Sub

        Public Function GetLayoutPanel(id As String) As LayoutPanel
            Return _form.ActiveWindow?.ScreenPanel.FindPanelById(id)
        End Function

        ''' <summary>The view column whose panel has the Id id (its Width is 0 while collapsed).</summary>
        Public Function GetColumnByLayoutPanel(id As String) As Layout.Views.ViewColumn
            Return GetLayoutPanel(id)?.Column
        End Function
    End Class

    ''' <summary>
    ''' Base of the program's main window: a menu strip (TopMenu), a left-hand menu tree (LeftMenu) and
    ''' one tab per open screen. OpenDialog shows a screen in a modal form.
    ''' </summary>
    Public Class BaseMainForm
        Inherits Form

        Private ReadOnly _screens As New TabControl With {.Dock = DockStyle.Fill}
        Private _nonActiveWindows As PermissionType = PermissionType.Enabled
        Private _activeWindow As ScreenWindow

        Public Sub New()
            KeyPreview = True
            TopMenu = New Menu.TopMenu
            LeftMenu = New Menu.LeftMenu
            ScreenDock = New ScreenDock(Me)
            Controls.Add(_screens)
            Controls.Add(LeftMenu.Tree)
            Controls.Add(TopMenu.Strip)
            MainMenuStrip = TopMenu.Strip
            AddHandler _screens.Selecting, Sub(s, e)
                                               If _nonActiveWindows <> PermissionType.Enabled AndAlso e.TabPage IsNot _activeWindow?.Parent Then e.Cancel = True
                                           End Sub
            AddHandler _screens.Deselecting, Sub(s, e) RememberFocus()
            AddHandler _screens.Selected, Sub(s, e) ActivateSelected()
            App.MainForm = Me
        End Sub

        Public ReadOnly Property TopMenu As Menu.TopMenu
        Public ReadOnly Property LeftMenu As Menu.LeftMenu
        Public ReadOnly Property ScreenDock As ScreenDock

        ''' <summary>True while a screen holds unsaved changes; closing the window then asks first.</summary>
        Public Property IsModal As Boolean

        ''' <summary>The window of the screen at the front of the main window.</summary>
        Friend ReadOnly Property ActiveWindow As ScreenWindow
            Get
                Return _activeWindow
            End Get
        End Property

        ''' <summary>Opens a screen of type configurationType in a tab; isSingleInstance reuses an open one of that type.</summary>
        Public Sub OpenScreen(configurationType As Type, spawnParameters As ISpawnParameters, Optional isSingleInstance As Boolean = True)
            If isSingleInstance Then
                For Each page As TabPage In _screens.TabPages
                    Dim openWindow = DirectCast(page.Controls(0), ScreenWindow)
                    Dim open = openWindow.Configuration
                    If open.GetType() Is configurationType Then
                        RememberFocus()
                        _activeWindow = openWindow
                        _screens.SelectedTab = page
                        open.Initialise(spawnParameters)
                        If Not open.IsAbortAndClose Then open.ShowScreen()
                        Return
                    End If
                Next
            End If
            Dim cfg = DirectCast(Activator.CreateInstance(configurationType), Configuration)
            cfg.Initialise(spawnParameters)
            If cfg.IsAbortAndClose Then Return
            Dim window As New ScreenWindow(cfg, cfg.GetScreenView())
            Dim newPage As New TabPage(cfg.ScreenTitle)
            newPage.Controls.Add(window)
            RememberFocus()
            ' Set first, so selecting the new tab does not Refresh a screen that is not shown yet.
            _activeWindow = window
            _screens.TabPages.Add(newPage)
            _screens.SelectedTab = newPage
            cfg.ApplyInitialPermissions()
            cfg.ShowScreen()
            If Not cfg.IsAbortAndClose Then newPage.Text = cfg.ScreenTitle
        End Sub

        Public Sub OpenScreen(Of T As Configuration)(spawnParameters As ISpawnParameters)
            OpenScreen(GetType(T), spawnParameters)
        End Sub

        ''' <summary>Shows a screen of type configurationType in a modal form sized DialogWidth x DialogHeight.</summary>
        Public Function OpenDialog(configurationType As Type, spawnParameters As ISpawnParameters) As ScreenResult
            Dim cfg = DirectCast(Activator.CreateInstance(configurationType), Configuration)
            RememberFocus()
            Using form As New Form With {.StartPosition = FormStartPosition.CenterParent, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                         .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .KeyPreview = True}
                cfg.DialogForm = form
                cfg.Initialise(spawnParameters)
                If Not cfg.IsAbortAndClose Then
                    form.Text = cfg.ScreenTitle
                    form.ClientSize = New Size(cfg.DialogWidth, cfg.DialogHeight)
                    form.Controls.Add(New ScreenWindow(cfg, cfg.GetScreenView()))
                    cfg.ApplyInitialPermissions()
                    AddHandler form.Shown, Sub(s, e) cfg.ShowScreen()
                    AddHandler form.KeyDown, Sub(s, e) cfg.KeyDown(e)
                    form.ShowDialog(Me)
                End If
                cfg.DialogForm = Nothing
                Dim result As New ScreenResult With {.Result = If(cfg.IsAbortAndClose, DialogResult.Cancel, form.DialogResult), .Fields = cfg.Fields,
                                                     .HasRowVersionValidation = cfg.HasRowVersionValidation}
                _activeWindow?.Configuration.SelectInitialControl()
                Return result
            End Using
        End Function

        ''' <summary>Closes the screen's tab, or its dialog (Cancel unless a result was set).</summary>
        Public Sub CloseScreen(configuration As Configuration)
            If configuration.DialogForm IsNot Nothing Then
                If configuration.DialogForm.DialogResult = DialogResult.None Then configuration.DialogForm.DialogResult = DialogResult.Cancel
                configuration.DialogForm.Close()
                Return
            End If
            Dim window = configuration.ScreenWindow
            Dim page = TryCast(window?.Parent, TabPage)
            If page Is Nothing OrElse Not _screens.TabPages.Contains(page) Then Return
            If window Is _activeWindow Then _nonActiveWindows = PermissionType.Enabled
            ' Focus leaves the page and the last page is deselected first, so removing it does not move focus into a
            ' vanishing tab.
            If ActiveControl Is _screens OrElse _screens.Contains(ActiveControl) Then ActiveControl = Nothing
            If _screens.TabCount = 1 Then _screens.SelectedIndex = -1
            ' Mono takes the selected page out before it moves the selection (the last page's index then
            ' points past the end), so the page before it (or after the first) is brought to the front first.
            If _screens.TabCount > 1 AndAlso _screens.SelectedTab Is page Then _screens.SelectedIndex = If(_screens.SelectedIndex > 0, _screens.SelectedIndex - 1, 1)
            _screens.TabPages.Remove(page)
            page.Dispose()
            If _screens.TabCount = 0 Then _activeWindow = Nothing
        End Sub

        ''' <summary>Whether the user may switch to the other open screens: only while Enabled.</summary>
        Public Sub SetNonActiveWindows(permission As PermissionType)
            _nonActiveWindows = permission
        End Sub

        ''' <summary>Shrinks the filter panel of the front screen to its collapsed strip (only when there is content to show).</summary>
        Public Sub CollapseFilterPanel(isContentShowing As Boolean)
            SetFilterPanel(Not isContentShowing)
        End Sub

        Public Sub ExpandFilterPanel(isContentShowing As Boolean)
            SetFilterPanel(True)
        End Sub

        Private Sub SetFilterPanel(isExpanded As Boolean)
            Dim expanded = ScreenDock.GetLayoutPanel(Constants.View.EXPANDED_FILTER_PANEL)
            Dim collapsed = ScreenDock.GetLayoutPanel(Constants.View.COLLAPSED_FILTER_PANEL)
            If expanded IsNot Nothing Then
                expanded.Column.Width = If(isExpanded, expanded.Column.DesignWidth, 0)
                expanded.Visible = isExpanded
            End If
            If collapsed IsNot Nothing Then
                collapsed.Column.Width = If(isExpanded, 0, collapsed.Column.DesignWidth)
                collapsed.Visible = Not isExpanded
            End If
        End Sub

        Private Sub RememberFocus()
            If _activeWindow IsNot Nothing Then
                Dim focused = _activeWindow.ScreenPanel.ActiveControl
                If focused IsNot Nothing Then _activeWindow.Configuration.InitialControl = focused
            End If
        End Sub

        ''' <summary>A screen that comes back to the front is refreshed.</summary>
        Private Sub ActivateSelected()
            Dim window = TryCast(_screens.SelectedTab?.Controls.Cast(Of Control).FirstOrDefault(), ScreenWindow)
            If window Is Nothing OrElse window Is _activeWindow Then Return
            _activeWindow = window
            window.Configuration.Refresh()
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled Then _activeWindow?.Configuration.KeyDown(e)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If TopMenu.ProcessKey(keyData) Then Return True
            If _activeWindow IsNot Nothing AndAlso _activeWindow.Configuration.ProcessTabKeys(keyData) Then Return True
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If IsModal AndAlso e.CloseReason = CloseReason.UserClosing AndAlso
               Helpers.MessageBoxHelper.ShowYesNo("There are unsaved changes. Close anyway?", False) <> DialogResult.Yes Then e.Cancel = True
            MyBase.OnFormClosing(e)
        End Sub
    End Class

End Namespace
