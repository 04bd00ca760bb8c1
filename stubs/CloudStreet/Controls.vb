' Stand-in for the outside UI framework (CloudStreet.WinForms.Controls): the screen controls, each a
' UserControl that hosts a plain Windows Forms control, shows and edits its value, raises the
' events the screens wire (none while WFSV.IsSuppressEvents is set) and carries ControlPermissions.
' Written from the callers in this repository; it is not the original framework.
Imports System.Globalization
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace CloudStreet.WinForms.Controls.Base

    Public Class BaseControl
        Inherits UserControl

        Private _prevText As String = ""

        Public Sub New()
            ControlPermissions = New ControlPermissions(AddressOf ApplyPermission)
        End Sub

        Public ReadOnly Property ControlPermissions As ControlPermissions
        Public Property IsFilter As Boolean

        Public Event EnterKeyPressed As EventHandler

        ''' <summary>The hosted Windows Forms control, docked to fill this one.</summary>
        Protected Sub Host(inner As Control)
            inner.Dock = DockStyle.Fill
            AddHandler inner.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter AndAlso Not e.Alt AndAlso Not e.Control Then RaiseEvent_(Sub() RaiseEvent EnterKeyPressed(Me, EventArgs.Empty))
                                      End Sub
            Controls.Add(inner)
        End Sub

        ''' <summary>Runs raise unless events are suppressed.</summary>
        Protected Sub RaiseEvent_(raise As Action)
            If Not WFSV.IsSuppressEvents Then raise()
        End Sub

        Protected Overridable Sub ApplyPermission(permission As PermissionType)
            ControlPermissions.ApplyToControl(Me, permission)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If Not WFSV.IsSuppressEvents Then MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            If Not WFSV.IsSuppressEvents Then MyBase.OnClick(e)
        End Sub

        Public ReadOnly Property HasTextChanged As Boolean
            Get
                Return Text <> _prevText
            End Get
        End Property

        Public Sub ResetPrevText()
            _prevText = Text
        End Sub

        ''' <summary>Hidden hides the control, Disabled greys it out.</summary>
        Protected Sub ShowPermission(permission As PermissionType)
            Visible = permission <> PermissionType.Hidden
            Enabled = permission <> PermissionType.Disabled
        End Sub

        ''' <summary>Text boxes: ReadOnly keeps the text readable and selectable; Disabled greys it out.</summary>
        Protected Sub ApplyToTextBox(box As TextBoxBase, permission As PermissionType)
            ShowPermission(permission)
            box.ReadOnly = permission = PermissionType.ReadOnly
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.Labels

    Public Class Label
        Inherits Base.BaseControl

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.Transparent
            TabStop = False
        End Sub

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
                Invalidate()
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property TextOrientation As Orientation = Orientation.Horizontal

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If String.IsNullOrEmpty(Text) Then Return
            Dim flags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            Select Case TextAlignment
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter : flags = flags Or TextFormatFlags.HorizontalCenter
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight : flags = flags Or TextFormatFlags.Right
            End Select
            Select Case TextAlignment
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight : flags = flags Or TextFormatFlags.VerticalCenter
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight : flags = flags Or TextFormatFlags.Bottom
            End Select
            If TextOrientation = Orientation.Vertical Then
                ' Drawn turned a quarter to the right, reading top to bottom.
                e.Graphics.TranslateTransform(Width, 0)
                e.Graphics.RotateTransform(90)
                TextRenderer.DrawText(e.Graphics, Text, Font, New Rectangle(0, 0, Height, Width), ForeColor, flags)
                e.Graphics.ResetTransform()
            Else
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, flags)
            End If
        End Sub

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ShowPermission(permission)
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.Buttons

    Public Class Button
        Inherits Base.BaseControl

        Private _originalCaption As String

        Public Sub New()
            ButtonControl = New System.Windows.Forms.Button With {.UseMnemonic = True, .UseVisualStyleBackColor = True}
            AddHandler ButtonControl.Click, Sub(s, e) OnClick(e)
            Host(ButtonControl)
        End Sub

        ''' <summary>The hosted button, e.g. for a form's AcceptButton/CancelButton.</summary>
        Public ReadOnly Property ButtonControl As System.Windows.Forms.Button

        Public Property Caption As String
            Get
                Return ButtonControl.Text
            End Get
            Set(value As String)
                If _originalCaption Is Nothing Then _originalCaption = value
                ButtonControl.Text = value
            End Set
        End Property

        ''' <summary>A data action (one that changes data) is not allowed on ReadOnly permission.</summary>
        Public Property IsDataAction As Boolean

        Public Property DefaultTabStop As Boolean
            Get
                Return ButtonControl.TabStop
            End Get
            Set(value As Boolean)
                ButtonControl.TabStop = value
                TabStop = value
            End Set
        End Property

        ''' <summary>Gives the button the focus, so the user sees it and Enter/Space presses it.</summary>
        Public Sub Highlight()
            ButtonControl.Focus()
        End Sub

        ''' <summary>Puts back the first caption the button was given.</summary>
        Public Sub ResetCaption()
            If _originalCaption IsNot Nothing Then ButtonControl.Text = _originalCaption
        End Sub

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ControlPermissions.ApplyToControl(Me, permission, allowsReadOnly:=Not IsDataAction)
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.TextBoxes

    Public Class NonMaskedTextBox
        Inherits Base.BaseControl

        Private ReadOnly _box As New TextBox
        Private _readOnlyBackColor As Color = SystemColors.Control

        Public Sub New()
            AddHandler _box.TextChanged, Sub(s, e) Text = _box.Text
            Host(_box)
        End Sub

        ''' <summary>The text; Nothing when empty.</summary>
        Public Property Value As String
            Get
                Return If(_box.Text = "", Nothing, _box.Text)
            End Get
            Set(value As String)
                _box.Text = If(value, "")
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return _box.MaxLength
            End Get
            Set(value As Integer)
                _box.MaxLength = value
            End Set
        End Property

        Public Property IsMultiLine As Boolean
            Get
                Return _box.Multiline
            End Get
            Set(value As Boolean)
                _box.Multiline = value
                _box.AcceptsReturn = value
                _box.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
            End Set
        End Property

        Public Property IsRequired As Boolean
            Get
                Return _box.BackColor = Color.LightYellow
            End Get
            Set(value As Boolean)
                _box.BackColor = If(value, Color.LightYellow, SystemColors.Window)
            End Set
        End Property

        ''' <summary>Shows the text as password characters.</summary>
        Public Property IsPassword As Boolean
            Get
                Return _box.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                _box.UseSystemPasswordChar = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return _box.ForeColor
            End Get
            Set(value As Color)
                ' An empty colour means the default: the inner box would otherwise ask this control,
                ' which asks the box again.
                _box.ForeColor = If(value.IsEmpty, SystemColors.WindowText, value)
            End Set
        End Property

        ''' <summary>The back colour while the box is read-only.</summary>
        Public Property ReadOnlyBackColor As Color
            Get
                Return _readOnlyBackColor
            End Get
            Set(value As Color)
                _readOnlyBackColor = value
                If _box.ReadOnly Then _box.BackColor = value
            End Set
        End Property

        ''' <summary>Leaves the caret at the end with nothing selected.</summary>
        Public Sub ResetSelection()
            _box.SelectionStart = _box.TextLength
            _box.SelectionLength = 0
        End Sub

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            Dim wasRequired = IsRequired
            ApplyToTextBox(_box, permission)
            If _box.ReadOnly Then _box.BackColor = _readOnlyBackColor Else IsRequired = wasRequired
        End Sub
    End Class

    ''' <summary>A text box for a number of type T (Integer, Decimal), checked against MinValue/MaxValue.</summary>
    Public Class MaskedNumericTextBox(Of T As Structure)
        Inherits Base.BaseControl

        Private ReadOnly _box As New TextBox

        Public Sub New()
            AddHandler _box.TextChanged, Sub(s, e) Text = _box.Text
            AddHandler _box.KeyPress, Sub(s, e)
                                          If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso "-.,".IndexOf(e.KeyChar) < 0 AndAlso
                                             Not CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Contains(e.KeyChar) Then e.Handled = True
                                      End Sub
            AddHandler _box.Validated, Sub(s, e) Value = Value
            Host(_box)
        End Sub

        Public Property FormatString As String

        Public Property MinValue As T
            Get
                Return _minValue
            End Get
            Set(value As T)
                _minValue = value
                _hasMin = True
            End Set
        End Property
        Private _minValue As T, _hasMin As Boolean

        Public Property MaxValue As T
            Get
                Return _maxValue
            End Get
            Set(value As T)
                _maxValue = value
                _hasMax = True
            End Set
        End Property
        Private _maxValue As T, _hasMax As Boolean

        ''' <summary>The number; Nothing when empty or not a number. A value out of range is held to the nearest bound.</summary>
        Public Property Value As T?
            Get
                Dim number As Decimal
                If Not Decimal.TryParse(_box.Text, NumberStyles.Any, CultureInfo.CurrentCulture, number) Then Return Nothing
                If _hasMin Then number = Math.Max(number, Convert.ToDecimal(_minValue))
                If _hasMax Then number = Math.Min(number, Convert.ToDecimal(_maxValue))
                If GetType(T) = GetType(Integer) Then number = Math.Round(number)
                Return CType(Convert.ChangeType(number, GetType(T)), T)
            End Get
            Set(value As T?)
                _box.Text = If(value.HasValue, If(FormatString Is Nothing, value.Value.ToString(), CType(CObj(value.Value), IFormattable).ToString(FormatString, CultureInfo.CurrentCulture)), "")
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return _box.MaxLength
            End Get
            Set(value As Integer)
                _box.MaxLength = value
            End Set
        End Property

        Public Property TextAlignment As HorizontalAlignment
            Get
                Return _box.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                _box.TextAlign = value
            End Set
        End Property

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ApplyToTextBox(_box, permission)
        End Sub
    End Class

    ''' <summary>A text box for a date/time of type T (Date?), shown and read with FormatString.</summary>
    Public Class MaskedDateTimeTextBox(Of T)
        Inherits Base.BaseControl

        Private ReadOnly _box As New TextBox

        Public Sub New()
            AddHandler _box.TextChanged, Sub(s, e) Text = _box.Text
            AddHandler _box.Validated, Sub(s, e) Value = Value
            Host(_box)
        End Sub

        Public Property FormatString As String

        Public Property Value As T
            Get
                Dim d As Date
                If (FormatString IsNot Nothing AndAlso Date.TryParseExact(_box.Text, FormatString, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d)) OrElse
                   Date.TryParse(_box.Text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return DirectCast(CObj(d), T)
                Return Nothing
            End Get
            Set(value As T)
                Dim o As Object = value
                _box.Text = If(o Is Nothing, "", If(FormatString Is Nothing, CDate(o).ToString(), CDate(o).ToString(FormatString)))
            End Set
        End Property

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ApplyToTextBox(_box, permission)
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.CheckBoxes

    Public Class CheckBox
        Inherits Base.BaseControl

        Private ReadOnly _box As New System.Windows.Forms.CheckBox

        Public Sub New()
            AddHandler _box.CheckStateChanged, Sub(s, e)
                                                Text = _box.CheckState.ToString()
                                                RaiseEvent_(Sub() RaiseEvent ToggleStateChanged(Me, EventArgs.Empty))
                                            End Sub
            Host(_box)
        End Sub

        Public Event ToggleStateChanged As EventHandler

        ''' <summary>Ticked or not; Nothing while the box shows neither (indeterminate).</summary>
        Public Property IsChecked As Boolean?
            Get
                If _box.CheckState = CheckState.Indeterminate Then Return Nothing
                Return _box.Checked
            End Get
            Set(value As Boolean?)
                _box.CheckState = If(Not value.HasValue, CheckState.Indeterminate, If(value.Value, CheckState.Checked, CheckState.Unchecked))
            End Set
        End Property

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ShowPermission(permission)
            _box.AutoCheck = permission = PermissionType.Enabled
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.ComboBoxes

    ''' <summary>A drop-down list of the rows of a DataTable: shows displayMember, selects by valueMember.</summary>
    Public Class ComboBox
        Inherits Base.BaseControl

        Private ReadOnly _box As New System.Windows.Forms.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Private _isLoading As Boolean

        Private Class Item
            Public Value As Object
            Public Display As String
            Public Overrides Function ToString() As String
                Return Display
            End Function
        End Class

        Public Sub New()
            AddHandler _box.SelectedIndexChanged, Sub(s, e)
                                                      If _isLoading Then Return
                                                      Text = _box.Text
                                                      RaiseEvent_(Sub() RaiseEvent SelectedValueChanged(Me, EventArgs.Empty))
                                                  End Sub
            Host(_box)
        End Sub

        Public Event SelectedValueChanged As EventHandler

        Public Property IsRequired As Boolean
            Get
                Return _box.BackColor = Color.LightYellow
            End Get
            Set(value As Boolean)
                _box.BackColor = If(value, Color.LightYellow, SystemColors.Window)
            End Set
        End Property

        ''' <summary>Fills the list from data; the selected value is kept when the new rows hold it.</summary>
        Public Sub Initialize(data As DataTable, valueMember As String, displayMember As String)
            Dim current = SelectedValue
            _isLoading = True
            Try
                _box.Items.Clear()
                If data IsNot Nothing Then
                    For Each row As DataRow In data.Rows
                        If row.RowState = DataRowState.Deleted Then Continue For
                        _box.Items.Add(New Item With {.Value = If(IsDBNull(row(valueMember)), Nothing, row(valueMember)), .Display = Convert.ToString(row(displayMember))})
                    Next
                End If
                _box.SelectedIndex = IndexOf(current)
            Finally
                _isLoading = False
            End Try
            If current IsNot Nothing AndAlso _box.SelectedIndex < 0 Then RaiseEvent_(Sub() RaiseEvent SelectedValueChanged(Me, EventArgs.Empty))
        End Sub

        Private Function IndexOf(value As Object) As Integer
            If value Is Nothing Then Return -1
            Dim key = Convert.ToString(value, CultureInfo.InvariantCulture)
            For i = 0 To _box.Items.Count - 1
                If Convert.ToString(DirectCast(_box.Items(i), Item).Value, CultureInfo.InvariantCulture) = key Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The ID of the chosen row (callers read it as Integer?, e.g. SelectedValue.HasValue); Nothing when none is chosen.</summary>
        Public Property SelectedValue As Integer?
            Get
                Dim value As Object = If(_box.SelectedIndex < 0, Nothing, DirectCast(_box.SelectedItem, Item).Value)
                Return If(value Is Nothing, Nothing, CType(Convert.ToInt32(value, CultureInfo.InvariantCulture), Integer?))
            End Get
            Set(value As Integer?)
                _box.SelectedIndex = IndexOf(value)
            End Set
        End Property

        ''' <summary>Empties the list.</summary>
        Public Sub Clear()
            _box.Items.Clear()
            _box.SelectedIndex = -1
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.DateTimePickers

    ''' <summary>A date picker that may hold no date (its tick box cleared).</summary>
    Public Class DatePicker
        Inherits Base.BaseControl

        Protected ReadOnly Picker As New System.Windows.Forms.DateTimePicker With {.ShowCheckBox = True, .Checked = False, .Format = DateTimePickerFormat.Short}

        Public Sub New()
            AddHandler Picker.ValueChanged, Sub(s, e) OnPickerChanged()
            ' Ticking or clearing the box changes the value too (Mono raises no ValueChanged for it).
            AddHandler Picker.MouseUp, Sub(s, e) If Picker.Checked <> _wasChecked Then OnPickerChanged()
            AddHandler Picker.KeyUp, Sub(s, e) If Picker.Checked <> _wasChecked Then OnPickerChanged()
            Host(Picker)
        End Sub

        Private _wasChecked As Boolean

        Private Sub OnPickerChanged()
            _wasChecked = Picker.Checked
            Text = If(Picker.Checked, Picker.Text, "")
            RaiseEvent_(Sub() RaiseEvent ValueChanged(Me, EventArgs.Empty))
        End Sub

        Public Event ValueChanged As EventHandler

        Public Property IsRequired As Boolean

        Public Property Value As Date?
            Get
                If Not Picker.Checked Then Return Nothing
                Return Picker.Value
            End Get
            Set(value As Date?)
                ' Ticked first, so that ValueChanged finds the new value; ticking or clearing alone is a change too.
                Picker.Checked = value.HasValue
                If value.HasValue Then Picker.Value = If(value.Value < Picker.MinDate, Picker.MinDate, If(value.Value > Picker.MaxDate, Picker.MaxDate, value.Value))
                If Picker.Checked <> _wasChecked Then OnPickerChanged()
                Text = If(Picker.Checked, Picker.Text, "")
            End Set
        End Property

        ''' <summary>The value the screen loaded; the text then counts as unchanged.</summary>
        Public Property InitialValue As Date?
            Get
                Return _initialValue
            End Get
            Set(value As Date?)
                _initialValue = value
                ResetPrevText()
            End Set
        End Property
        Private _initialValue As Date?

        Public Property FormatString As String
            Get
                Return Picker.CustomFormat
            End Get
            Set(value As String)
                Picker.CustomFormat = value
                Picker.Format = If(value Is Nothing, DateTimePickerFormat.Short, DateTimePickerFormat.Custom)
            End Set
        End Property

        Public Property MinValue As Date
            Get
                Return Picker.MinDate
            End Get
            Set(value As Date)
                Picker.MinDate = value
            End Set
        End Property

        Public Property MaxValue As Date
            Get
                Return Picker.MaxDate
            End Get
            Set(value As Date)
                Picker.MaxDate = value
            End Set
        End Property
    End Class

    ''' <summary>A date and time picker; FormatString normally shows the time too.</summary>
    Public Class DateTimePicker
        Inherits DatePicker

        Public Sub New()
            Picker.Format = DateTimePickerFormat.Custom
            Picker.CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
        End Sub
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.TimePickers

    ''' <summary>A time-of-day picker that may hold no time.</summary>
    Public Class TimePicker
        Inherits Base.BaseControl

        Private ReadOnly _picker As New System.Windows.Forms.DateTimePicker With {.ShowCheckBox = True, .Checked = False, .ShowUpDown = True,
                                                                                  .Format = DateTimePickerFormat.Time}

        Public Sub New()
            AddHandler _picker.ValueChanged, Sub(s, e) OnPickerChanged()
            ' As the date picker: ticking or clearing the box changes the value too.
            AddHandler _picker.MouseUp, Sub(s, e) If _picker.Checked <> _wasChecked Then OnPickerChanged()
            AddHandler _picker.KeyUp, Sub(s, e) If _picker.Checked <> _wasChecked Then OnPickerChanged()
            Host(_picker)
        End Sub

        Private _wasChecked As Boolean

        Private Sub OnPickerChanged()
            _wasChecked = _picker.Checked
            Text = If(_picker.Checked, _picker.Text, "")
            RaiseEvent_(Sub() RaiseEvent ValueChanged(Me, EventArgs.Empty))
        End Sub

        Public Event ValueChanged As EventHandler

        Public Property IsRequired As Boolean

        Public Property Value As TimeSpan?
            Get
                If Not _picker.Checked Then Return Nothing
                ' The time it shows (hours and minutes), not the seconds of the moment the box was ticked.
                Return New TimeSpan(_picker.Value.Hour, _picker.Value.Minute, 0)
            End Get
            Set(value As TimeSpan?)
                ' Ticked first, so that ValueChanged finds the new value; ticking or clearing alone is a change too.
                _picker.Checked = value.HasValue
                If value.HasValue Then _picker.Value = Date.Today.Add(value.Value)
                If _picker.Checked <> _wasChecked Then OnPickerChanged()
                Text = If(_picker.Checked, _picker.Text, "")
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return _picker.CustomFormat
            End Get
            Set(value As String)
                _picker.CustomFormat = value
                _picker.Format = If(value Is Nothing, DateTimePickerFormat.Time, DateTimePickerFormat.Custom)
            End Set
        End Property
    End Class

End Namespace

Namespace CloudStreet.WinForms.Controls.Separators

    ''' <summary>A horizontal line across its cell.</summary>
    Public Class Separator
        Inherits Base.BaseControl

        Public Sub New()
            TabStop = False
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            ControlPaint.DrawBorder3D(e.Graphics, 0, Height \ 2 - 1, Width, 2, Border3DStyle.Etched, Border3DSide.Top)
        End Sub
    End Class

End Namespace
