' Stand-in for the outside UI framework (CloudStreet.WinForms.Controls.Grids): a grid on a
' DataGridView bound to a DataTable, with columns described by GridColumn, button and drop-down
' button columns, editable cells, row events and column sums. Written from the callers in this
' repository; it is not the original framework.
Imports System.Reflection
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace CloudStreet.WinForms.Controls.Grids

    Public Enum ColumnType
        Text
        [Integer]
        [Decimal]
        CheckBox
        ComboBox
        Button
        DropDownButton
        HyperLink
        Separator
    End Enum

    Public Enum ColumnSummaryType
        None
        Sum
    End Enum

    Public Enum DropDownButtonMenuItemType
        Standard
        [Default]
    End Enum

    ''' <summary>One entry of a drop-down button column's menu; its click reaches ButtonClick with its Name.</summary>
    Public Class DropDownButtonMenuItem
        Friend ReadOnly Property Name As String
        Friend ReadOnly Property Caption As String
        Friend ReadOnly Property IsDataAction As Boolean
        Friend ReadOnly Property ItemType As DropDownButtonMenuItemType
        ''' <summary>When set, the item is offered only on rows where this column holds True.</summary>
        Friend ReadOnly Property VisibleColumn As GridColumn
        Public ReadOnly Property ControlPermissions As New ControlPermissions(Nothing)

        Public Sub New(name As String, caption As String, image As Image, columnName As String, securityGroup As String,
                       isBeginGroup As Boolean, isDataAction As Boolean, itemType As DropDownButtonMenuItemType,
                       toolTipText As String, visibleColumn As GridColumn)
            Me.Name = name
            Me.Caption = caption
            Me.IsDataAction = isDataAction
            Me.ItemType = itemType
            Me.VisibleColumn = visibleColumn
            ControlPermissions.SecurityGroup = securityGroup
        End Sub
    End Class

    ''' <summary>A column of a Grid: the DataTable column it shows (ColumnName), how, and its permissions.</summary>
    Public Class GridColumn
        Friend GridViewColumn As DataGridViewColumn

        Public ReadOnly Property ColumnName As String
        Friend ReadOnly Property ColumnType As ColumnType
        Friend ReadOnly Property Caption As String
        Friend ReadOnly Property Width As Integer?
        Friend ReadOnly Property PinnedColumnPosition As PinnedColumnPosition
        Public ReadOnly Property IsDataAction As Boolean
        Friend ReadOnly Property IsDeletedLogic As Boolean
        Friend ReadOnly Property IsEditable As Boolean
        Friend ReadOnly Property MaxLength As Integer?
        Friend ReadOnly Property SummaryType As ColumnSummaryType
        Friend ReadOnly Property SummaryFormatString As String
        Friend ReadOnly Property TextAlignment As ContentAlignment
        Friend ReadOnly Property ComboValueMember As String
        Friend ReadOnly Property ComboDisplayMember As String
        Friend ReadOnly Property FormatString As String
        Public ReadOnly Property ControlPermissions As ControlPermissions
        Friend ReadOnly Property MenuItems As List(Of DropDownButtonMenuItem)

        Public Sub New(columnName As String, Optional columnType As ColumnType = ColumnType.Text, Optional caption As String = Nothing,
                       Optional width As Integer? = Nothing, Optional pinnedColumnPosition As PinnedColumnPosition = PinnedColumnPosition.None,
                       Optional permissionType As PermissionType = PermissionType.None, Optional isDataAction As Boolean = False,
                       Optional isDeletedLogic As Boolean = False, Optional isSortDisabled As Boolean = False, Optional isEditable As Boolean = False,
                       Optional maxLength As Integer? = Nothing, Optional toolTipText As String = Nothing, Optional image As Image = Nothing,
                       Optional securityGroup As String = Nothing, Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                       Optional summaryFormatString As String = Nothing, Optional isWordWrap As Boolean = False, Optional isCheckEditable As Boolean = False,
                       Optional textAlignment As ContentAlignment = ContentAlignment.MiddleLeft, Optional comboValueMember As String = Nothing,
                       Optional comboDisplayMember As String = Nothing, Optional dropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
                       Optional formatString As String = Nothing, Optional editFormatString As String = Nothing, Optional nullText As String = Nothing)
            Me.ColumnName = columnName
            Me.ColumnType = columnType
            Me.Caption = caption
            Me.Width = width
            Me.PinnedColumnPosition = pinnedColumnPosition
            Me.IsDataAction = isDataAction
            Me.IsDeletedLogic = isDeletedLogic
            Me.IsEditable = isEditable OrElse isCheckEditable
            Me.MaxLength = maxLength
            Me.SummaryType = summaryType
            Me.SummaryFormatString = summaryFormatString
            Me.TextAlignment = textAlignment
            Me.ComboValueMember = comboValueMember
            Me.ComboDisplayMember = comboDisplayMember
            Me.FormatString = formatString
            MenuItems = If(dropDownButtonMenuItems, New List(Of DropDownButtonMenuItem))
            ControlPermissions = New ControlPermissions(AddressOf ApplyPermission) With {.DesignPermissionType = permissionType, .SecurityGroup = securityGroup}
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return ColumnName
            End Get
        End Property

        Public ReadOnly Property DropDownButtonMenuItems(index As Integer) As DropDownButtonMenuItem
            Get
                Return MenuItems(index)
            End Get
        End Property

        ''' <summary>A column with neither caption nor width only carries data and is never shown (nor is a Hidden or Disabled one).</summary>
        Friend ReadOnly Property IsDataOnly As Boolean
            Get
                Return Caption Is Nothing AndAlso Width Is Nothing AndAlso ColumnType <> ColumnType.Button AndAlso ColumnType <> ColumnType.DropDownButton
            End Get
        End Property

        ''' <summary>Button, drop-down button and link columns: bound to no data, their click raises the grid's ButtonClick.</summary>
        Friend ReadOnly Property IsButton As Boolean
            Get
                Return ColumnType = ColumnType.Button OrElse ColumnType = ColumnType.DropDownButton OrElse ColumnType = ColumnType.HyperLink
            End Get
        End Property

        ''' <summary>Set by a grid made editable (isEditable): its Enabled columns can be edited in place.</summary>
        Friend Property IsInEditableGrid As Boolean

        Friend Function CreateGridViewColumn() As DataGridViewColumn
            Dim column As DataGridViewColumn
            Select Case ColumnType
                Case ColumnType.CheckBox : column = New DataGridViewCheckBoxColumn
                Case ColumnType.ComboBox : column = New DataGridViewComboBoxColumn With {.CellTemplate = New ComboBoxCell, .ValueMember = ComboValueMember, .DisplayMember = ComboDisplayMember,
                                                                                     .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing}
                Case ColumnType.Button, ColumnType.DropDownButton : column = New DataGridViewButtonColumn With {.Text = If(Caption, ""), .UseColumnTextForButtonValue = True}
                Case ColumnType.HyperLink : column = New DataGridViewLinkColumn
                Case Else
                    column = New DataGridViewTextBoxColumn
                    If MaxLength.HasValue Then DirectCast(column, DataGridViewTextBoxColumn).MaxInputLength = MaxLength.Value
            End Select
            column.Name = ColumnName
            If Not IsButton Then column.DataPropertyName = ColumnName
            column.HeaderText = If(IsButton, "", Caption)
            column.DefaultCellStyle.Alignment = CType(TextAlignment, DataGridViewContentAlignment)
            column.DefaultCellStyle.Format = FormatString
            column.DefaultCellStyle.NullValue = If(ColumnType = ColumnType.CheckBox, CObj(False), Nothing)
            If Width.HasValue Then
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ' Narrower than the default minimum (a separator column is 4 wide): Mono refuses a width below it.
                column.MinimumWidth = Math.Min(column.MinimumWidth, Math.Max(Width.Value, 2))
                column.Width = Math.Max(Width.Value, 2)
            Else
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                column.FillWeight = If(MaxLength, 100)
            End If
            column.Frozen = PinnedColumnPosition = PinnedColumnPosition.Left
            column.Tag = Me
            GridViewColumn = column
            ApplyPermission(ControlPermissions.CurrentPermissionType)
            Return column
        End Function

        Private Sub ApplyPermission(permission As PermissionType)
            If GridViewColumn Is Nothing Then Return
            GridViewColumn.Visible = permission >= PermissionType.ReadOnly AndAlso Not IsDataOnly
            GridViewColumn.ReadOnly = IsButton OrElse Not (IsEditable OrElse IsInEditableGrid) OrElse permission <> PermissionType.Enabled
        End Sub
    End Class

    ''' <summary>A combo box cell gives back the value of the row chosen, or an empty value when none is chosen.</summary>
    Friend Class ComboBoxCell
        Inherits DataGridViewComboBoxCell

        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle,
                                                       valueTypeConverter As System.ComponentModel.TypeConverter,
                                                       formattedValueTypeConverter As System.ComponentModel.TypeConverter,
                                                       context As DataGridViewDataErrorContexts) As Object
            ' A value shows as its row's display member (Mono shows the value itself).
            Dim row = RowOfValue(value)
            If row IsNot Nothing Then Return Convert.ToString(row(DisplayMember))
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End Function

        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, cellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, cellStyle)
            ' The box starts on the cell's own choice, or on none (Mono's starts on the first row and so changes the cell).
            Dim combo = TryCast(DataGridView?.EditingControl, System.Windows.Forms.ComboBox)
            Dim row = RowOfValue(GetValue(rowIndex))
            If combo IsNot Nothing Then combo.SelectedIndex = If(row Is Nothing, -1, row.Table.Rows.IndexOf(row))
        End Sub

        Private Function RowOfValue(value As Object) As DataRow
            Dim table = TryCast(DataSource, DataTable)
            If table Is Nothing OrElse value Is Nothing OrElse IsDBNull(value) OrElse Not table.Columns.Contains(DisplayMember) OrElse
               Not table.Columns.Contains(ValueMember) Then Return Nothing
            Return table.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) Convert.ToString(r(ValueMember)) = Convert.ToString(value))
        End Function

        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle,
                                                      formattedValueTypeConverter As System.ComponentModel.TypeConverter,
                                                      valueTypeConverter As System.ComponentModel.TypeConverter) As Object
            If String.IsNullOrEmpty(TryCast(formattedValue, String)) Then Return DBNull.Value
            ' The text chosen is a row's display member: the cell's value is that row's value member (Mono parses the text itself).
            Dim table = TryCast(DataSource, DataTable)
            If table IsNot Nothing AndAlso table.Columns.Contains(DisplayMember) AndAlso table.Columns.Contains(ValueMember) Then
                For Each row As DataRow In table.Rows
                    If Convert.ToString(row(DisplayMember)) = CStr(formattedValue) Then Return row(ValueMember)
                Next
            End If
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    ''' <summary>One row of a Grid; Value(column) reads and writes the bound DataTable row.</summary>
    Public Class GridRow
        Private ReadOnly _grid As Grid
        Friend ReadOnly GridViewRow As DataGridViewRow

        Friend Sub New(grid As Grid, row As DataGridViewRow)
            _grid = grid
            GridViewRow = row
        End Sub

        Friend ReadOnly Property DataRow As DataRow
            Get
                Return TryCast(GridViewRow.DataBoundItem, DataRowView)?.Row
            End Get
        End Property

        ''' <summary>The value in column; Nothing for an empty (DBNull) value.</summary>
        Default Public Property Value(column As GridColumn) As Object
            Get
                Dim row = DataRow
                If row Is Nothing OrElse Not row.Table.Columns.Contains(column.ColumnName) Then Return Nothing
                Dim result = If(row.RowState = DataRowState.Deleted, row(column.ColumnName, DataRowVersion.Original), row(column.ColumnName))
                Return If(IsDBNull(result), Nothing, result)
            End Get
            Set(value As Object)
                Dim row = DataRow
                If row Is Nothing Then
                    If GridViewRow.IsNewRow Then Return
                    GridViewRow.Cells(column.ColumnName).Value = value
                    Return
                End If
                If Not row.Table.Columns.Contains(column.ColumnName) Then row.Table.Columns.Add(column.ColumnName, GetType(Object))
                row(column.ColumnName) = If(value, DBNull.Value)
            End Set
        End Property

        ''' <summary>The value the user has typed into the cell and not yet committed, else Value.</summary>
        Public ReadOnly Property ValidationValue(column As GridColumn) As Object
            Get
                Dim view = GridViewRow.DataGridView
                If view IsNot Nothing AndAlso view.IsCurrentCellInEditMode AndAlso view.CurrentCell.OwningRow Is GridViewRow AndAlso
                   view.CurrentCell.OwningColumn.Tag Is column Then Return view.CurrentCell.EditedFormattedValue
                Return Value(column)
            End Get
        End Property

        ''' <summary>The empty row at the bottom where a new row is typed.</summary>
        Public ReadOnly Property IsNewRow As Boolean
            Get
                Return GridViewRow.IsNewRow OrElse (DataRow IsNot Nothing AndAlso (DataRow.RowState = DataRowState.Detached OrElse DataRow Is _grid.NewRowPlaceholder))
            End Get
        End Property

        ''' <summary>The row's key value (the grid's keyFieldName), used to find it again.</summary>
        Friend ReadOnly Property KeyValue As Object
            Get
                Dim row = DataRow
                If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return Nothing
                Dim key = _grid.KeyFieldName
                If key Is Nothing OrElse Not row.Table.Columns.Contains(key) Then Return Nothing
                Return If(IsDBNull(row(key)), Nothing, row(key))
            End Get
        End Property

        ''' <summary>A row added since the data was loaded.</summary>
        Public ReadOnly Property IsAdded As Boolean
            Get
                Return DataRow IsNot Nothing AndAlso DataRow.RowState = DataRowState.Added
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A grid on a DataGridView. Its columns are the Shared GridColumn properties of columnsType, its
    ''' rows a DataTable (RefreshGrid); keyFieldName identifies a row across refreshes.
    ''' </summary>
    Public Class Grid
        Inherits Base.BaseControl

        Private ReadOnly _view As New DataGridView With {.AutoGenerateColumns = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                         .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False,
                                                         .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = SystemColors.Window,
                                                         .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize,
                                                         .EditMode = DataGridViewEditMode.EditOnEnter}
        Private ReadOnly _summary As New System.Windows.Forms.Label With {.Dock = DockStyle.Bottom, .Height = 22, .Visible = False,
                                                                          .TextAlign = ContentAlignment.MiddleRight}
        Private ReadOnly _columnsType As Type
        Private ReadOnly _keyFieldName As String
        Private ReadOnly _columns As New List(Of GridColumn)
        Private _isInsertable As Boolean

        Public Event ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Public Event RowDoubleClick(sender As Object, row As GridRow)
        Public Event RowClick(sender As Object, column As GridColumn, row As GridRow)
        Public Event GridChanged(sender As Object, row As GridRow)
        Public Event CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
        Public Event CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        Public Sub New(name As String, columnsType As Type, keyFieldName As String, Optional permissionType As PermissionType = PermissionType.None,
                       Optional isMultiSelect As Boolean = False, Optional isColumnHeaderHidden As Boolean = False, Optional isWordWrap As Boolean = False,
                       Optional isRowHeaderVisible As Boolean = False, Optional isEditable As Boolean = False, Optional isDeletable As Boolean = False,
                       Optional securityGroup As String = Nothing, Optional isInsertable As Boolean = False, Optional toolTipText As String = Nothing,
                       Optional image As Image = Nothing, Optional backColor As Color? = Nothing, Optional isSortDisabled As Boolean = False,
                       Optional isFilterRowVisible As Boolean = False)
            Me.Name = name
            _columnsType = columnsType
            _keyFieldName = keyFieldName
            ControlPermissions.DesignPermissionType = permissionType
            ControlPermissions.SecurityGroup = securityGroup
            If isWordWrap Then
                _view.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                _view.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            End If
            _view.ReadOnly = Not isEditable
            _isInsertable = isInsertable
            _isEditable = isEditable
            _isMadeEditable = isEditable
            Host(_view)
            Controls.Add(_summary)
            AddHandlers()
        End Sub
        Private _isEditable As Boolean
        Private ReadOnly _isMadeEditable As Boolean

        Friend ReadOnly Property KeyFieldName As String
            Get
                Return _keyFieldName
            End Get
        End Property

        Public Property ErrorData As DataTable
        Public Property IsDirty As Boolean
        Public Property SaveErrorMessage As String
        Public Property ErrorCount As Integer
        Public Property SuccessCount As Integer
        Public ReadOnly Property IsInitialised As Boolean

        ''' <summary>The DataTable the grid shows.</summary>
        Public ReadOnly Property Data As DataTable
            Get
                Return TryCast(_view.DataSource, DataTable)
            End Get
        End Property

        Public ReadOnly Property HasError As Boolean
            Get
                Return ErrorCount > 0
            End Get
        End Property

        Public ReadOnly Property IsSuccess As Boolean
            Get
                Return ErrorCount = 0
            End Get
        End Property

        Public ReadOnly Property IsPartialSuccess As Boolean
            Get
                Return ErrorCount > 0 AndAlso SuccessCount > 0
            End Get
        End Property

        Public Sub ResetCounts()
            ErrorCount = 0
            SuccessCount = 0
            SaveErrorMessage = Nothing
        End Sub

        ''' <summary>Whether the user may type a new row at the bottom (only while the grid is Enabled).</summary>
        Public Property IsInsertable As Boolean
            Get
                Return _isInsertable
            End Get
            Set(value As Boolean)
                _isInsertable = value
                ApplyPermission(ControlPermissions.CurrentPermissionType)
            End Set
        End Property

        ''' <summary>Builds the columns from the Shared GridColumn members of the columns type, in declared order.</summary>
        Public Sub Initialise()
            _view.Columns.Clear()
            _columns.Clear()
            Const flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static
            Dim members = _columnsType.GetMembers(flags).Where(Function(m) TypeOf m Is PropertyInfo OrElse TypeOf m Is FieldInfo).OrderBy(Function(m) m.MetadataToken)
            For Each member In members
                Dim column As GridColumn = Nothing
                If TypeOf member Is PropertyInfo AndAlso DirectCast(member, PropertyInfo).PropertyType Is GetType(GridColumn) Then
                    column = DirectCast(DirectCast(member, PropertyInfo).GetValue(Nothing), GridColumn)
                ElseIf TypeOf member Is FieldInfo AndAlso DirectCast(member, FieldInfo).FieldType Is GetType(GridColumn) Then
                    column = DirectCast(DirectCast(member, FieldInfo).GetValue(Nothing), GridColumn)
                End If
                ' An auto-property's hidden backing field holds the same column as the property.
                If column Is Nothing OrElse _columns.Contains(column) Then Continue For
                _columns.Add(column)
            Next
            ' A grid with a column the user may edit is an editable grid.
            If _columns.Any(Function(c) c.IsEditable) Then _isEditable = True
            For Each column In _columns
                column.IsInEditableGrid = _isMadeEditable
                _view.Columns.Add(column.CreateGridViewColumn())
            Next
            ' Columns pinned right go to the right-hand end.
            For Each column In _columns.Where(Function(c) c.PinnedColumnPosition = PinnedColumnPosition.Right)
                column.GridViewColumn.DisplayIndex = _view.Columns.Count - 1
            Next
            _IsInitialised = True
        End Sub

        ''' <summary>Shows data (adding any column the grid has and the data lacks); the current row stays selected.</summary>
        Public Sub RefreshGrid(data As DataTable, Optional selectKeyValue As Object = Nothing)
            If Not IsInitialised Then Initialise()
            Dim key = CurrentRow(False)?.KeyValue
            If data IsNot Nothing Then
                ' The error button shows the row's error flag and holds no value of its own: the screens copy
                ' failed rows back by position, so the data keeps only the columns they gave it.
                For Each column In _columns.Where(Function(c) Not c.IsButton AndAlso c.ColumnName <> "COLUMN_ERRORBUTTON" AndAlso Not data.Columns.Contains(c.ColumnName))
                    data.Columns.Add(column.ColumnName, If(column.ColumnType = ColumnType.CheckBox, GetType(Boolean), GetType(Object)))
                Next
            End If
            Dim suppress = WFSV.IsSuppressEvents
            WFSV.IsSuppressEvents = True
            Try
                _view.DataSource = data
                _placeholder = Nothing
            Finally
                WFSV.IsSuppressEvents = suppress
            End Try
            RefreshPlaceholder()
            If key IsNot Nothing Then SelectRow(key)
            UpdateSummary()
        End Sub

        ''' <summary>Sets the rows a combo box column offers.</summary>
        Public Sub SetComboData(column As GridColumn, data As DataTable)
            If Not IsInitialised Then Initialise()
            Dim combo = TryCast(column.GridViewColumn, DataGridViewComboBoxColumn)
            If combo IsNot Nothing Then combo.DataSource = data
        End Sub

        ''' <summary>Gives data to every combo box column whose value column it holds.</summary>
        Public Sub RebindCombo(data As DataTable)
            If data Is Nothing Then Return
            For Each column In _columns.Where(Function(c) c.ColumnType = ColumnType.ComboBox AndAlso data.Columns.Contains(c.ComboValueMember))
                SetComboData(column, data)
            Next
        End Sub

        Public Sub Clear()
            _view.DataSource = Nothing
            IsDirty = False
            UpdateSummary()
        End Sub

        ''' <summary>The selected row; isIncludeNewRow False gives Nothing on the empty new-row line.</summary>
        Public ReadOnly Property CurrentRow(Optional isIncludeNewRow As Boolean = True) As GridRow
            Get
                Dim row = _view.CurrentRow
                If row Is Nothing OrElse ((row.IsNewRow OrElse (_placeholder IsNot Nothing AndAlso TryCast(row.DataBoundItem, DataRowView)?.Row Is _placeholder)) AndAlso
                                          Not isIncludeNewRow) Then Return Nothing
                Return New GridRow(Me, row)
            End Get
        End Property

        ''' <summary>Selects the row whose key field holds keyValue.</summary>
        Public Sub SelectRow(keyValue As Object)
            If keyValue Is Nothing OrElse Data Is Nothing OrElse Not Data.Columns.Contains(_keyFieldName) Then Return
            Dim wanted = Convert.ToString(keyValue, Globalization.CultureInfo.InvariantCulture)
            For Each row As DataGridViewRow In _view.Rows
                Dim item = TryCast(row.DataBoundItem, DataRowView)
                If item IsNot Nothing AndAlso item.Row.RowState <> DataRowState.Deleted AndAlso
                   Convert.ToString(item(_keyFieldName), Globalization.CultureInfo.InvariantCulture) = wanted Then
                    Dim cell = row.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
                    If cell IsNot Nothing Then _view.CurrentCell = cell
                    Return
                End If
            Next
        End Sub

        ''' <summary>Deletes the selected row from the data (a row not yet saved disappears, a saved one is marked deleted).</summary>
        Public Sub DeleteCurrentRow()
            Dim row = CurrentRow(False)
            If row Is Nothing Then Return
            Dim dataRow = row.DataRow
            If dataRow Is Nothing Then Return
            dataRow.Delete()
            IsDirty = True
            UpdateSummary()
            RaiseEvent_(Sub() RaiseEvent GridChanged(Me, Nothing))
        End Sub

        Public Sub RepaintCurrentRow()
            If _view.CurrentRow IsNot Nothing Then _view.InvalidateRow(_view.CurrentRow.Index)
        End Sub

        ''' <summary>Applies the grid's and every column's permissions.</summary>
        Public Sub ApplyPermissionType()
            ControlPermissions.ApplyPermissionType()
            For Each column In _columns
                column.ControlPermissions.ApplyPermissionType()
            Next
        End Sub

        Protected Overrides Sub ApplyPermission(permission As PermissionType)
            ShowPermission(permission)
            Dim isReadOnly = Not _isEditable OrElse permission <> PermissionType.Enabled
            If _view.ReadOnly <> isReadOnly Then _view.ReadOnly = isReadOnly
            RefreshPlaceholder()
            If Not _view.ReadOnly Then
                ' DataGridView.ReadOnly False clears the columns' own ReadOnly; put it back.
                For Each column In _columns
                    column.ControlPermissions.ApplyPermissionType()
                Next
            End If
        End Sub

        Private Function ColumnOf(index As Integer) As GridColumn
            If index < 0 Then Return Nothing
            Return TryCast(_view.Columns(index).Tag, GridColumn)
        End Function

        Private Function RowOf(index As Integer) As GridRow
            If index < 0 OrElse index >= _view.Rows.Count Then Return Nothing
            Return New GridRow(Me, _view.Rows(index))
        End Function

        Private Sub AddHandlers()
            AddHandler _view.CellContentClick, Sub(s, e)
                                                   ' Mono ticks a check box cell without marking it dirty: commit the tick at once.
                                                   If TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell AndAlso _view.IsCurrentCellInEditMode AndAlso
                                                      _view.CurrentCell.RowIndex = e.RowIndex AndAlso _view.CurrentCell.ColumnIndex = e.ColumnIndex Then
                                                       _view.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                   End If
                                                   Dim column = ColumnOf(e.ColumnIndex)
                                                   If column Is Nothing OrElse Not column.IsButton OrElse e.RowIndex < 0 Then Return
                                                   If column.ColumnType = ColumnType.DropDownButton Then
                                                       ShowMenu(column, e.RowIndex)
                                                   Else
                                                       Dim row = RowOf(e.RowIndex)
                                                       RaiseEvent_(Sub() RaiseEvent ButtonClick(Me, column.ColumnName, row))
                                                   End If
                                               End Sub
            AddHandler _view.CellFormatting, Sub(s, e)
                                                 ' A link column shows its caption as each row's link (Mono's link cells keep no column text).
                                                 Dim column = ColumnOf(e.ColumnIndex)
                                                 If column Is Nothing OrElse column.ColumnType <> ColumnType.HyperLink OrElse e.RowIndex < 0 Then Return
                                                 e.Value = column.Caption
                                                 e.FormattingApplied = True
                                             End Sub
            AddHandler _view.CellClick, Sub(s, e)
                                            If e.RowIndex < 0 Then Return
                                            Dim column = ColumnOf(e.ColumnIndex), row = RowOf(e.RowIndex)
                                            RaiseEvent_(Sub() RaiseEvent RowClick(Me, column, row))
                                        End Sub
            AddHandler _view.CellDoubleClick, Sub(s, e)
                                                  If e.RowIndex < 0 Then Return
                                                  Dim row = RowOf(e.RowIndex)
                                                  RaiseEvent_(Sub() RaiseEvent RowDoubleClick(Me, row))
                                              End Sub
            AddHandler _view.CellBeginEdit, Sub(s, e) _editCell = (e.RowIndex, e.ColumnIndex, CellText(e.RowIndex, e.ColumnIndex))
            AddHandler _view.CellValueChanged, Sub(s, e)
                                                   If e.RowIndex < 0 OrElse WFSV.IsSuppressEvents Then Return
                                                   ' Mono's grid commits the cell being edited on every Leave, changed or not; only a
                                                   ' value that differs from the one the edit began with is a change.
                                                   Dim text = CellText(e.RowIndex, e.ColumnIndex)
                                                   If _editCell.Row = e.RowIndex AndAlso _editCell.Column = e.ColumnIndex Then
                                                       If text = _editCell.Text Then Return
                                                       _editCell.Text = text
                                                   End If
                                                   IsDirty = True
                                                   UpdateSummary()
                                                   Dim column = ColumnOf(e.ColumnIndex), row = RowOf(e.RowIndex)
                                                   ' A row the user edits is marked changed, so the screen's save finds it.
                                                   Dim dataRow = row?.DataRow
                                                   If dataRow IsNot Nothing AndAlso dataRow.Table.Columns.Contains("COLUMN_HASCHANGED") Then dataRow("COLUMN_HASCHANGED") = True
                                                   ' Typing into the new-row placeholder makes it a row of its own; a new placeholder follows.
                                                   If dataRow IsNot Nothing AndAlso dataRow Is _placeholder Then
                                                       _placeholder = Nothing
                                                       RefreshPlaceholder()
                                                   End If
                                                   RaiseEvent CellValueChanged(Me, column, row)
                                                   RaiseEvent GridChanged(Me, row)
                                               End Sub
            AddHandler _view.CurrentCellDirtyStateChanged, Sub(s, e)
                                                               ' A tick in a check box column counts at once, not on leaving the cell.
                                                               If TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell AndAlso _view.IsCurrentCellDirty Then _view.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                           End Sub
            AddHandler _view.EditingControlShowing, Sub(s, e)
                                                        Dim column = ColumnOf(_view.CurrentCell.ColumnIndex), row = RowOf(_view.CurrentCell.RowIndex)
                                                        RaiseEvent_(Sub() RaiseEvent CellEditorInitialised(Me, column, row))
                                                    End Sub
            AddHandler _view.UserAddedRow, Sub(s, e)
                                               IsDirty = True
                                               Dim row = RowOf(e.Row.Index - 1)
                                               RaiseEvent_(Sub() RaiseEvent GridChanged(Me, row))
                                           End Sub
            AddHandler _view.Leave, Sub(s, e)
                                        ' Leaving the grid commits the row being typed, as leaving the row does, so a save
                                        ' that follows finds it in Data.
                                        If _view.DataSource Is Nothing Then Return
                                        If _view.IsCurrentRowDirty Then
                                            _view.EndEdit()
                                            DirectCast(_view.BindingContext(_view.DataSource), CurrencyManager).EndCurrentEdit()
                                        End If
                                    End Sub
            AddHandler _view.CellFormatting, Sub(s, e)
                                                 ' A row marked for deletion is struck through; a row the save refused shows its red error button.
                                                 Dim dataRow = RowOf(e.RowIndex)?.DataRow
                                                 If dataRow Is Nothing OrElse dataRow.RowState = DataRowState.Deleted Then Return
                                                 If dataRow.Table.Columns.Contains("COLUMN_ISDELETED") AndAlso Equals(dataRow("COLUMN_ISDELETED"), True) Then
                                                     If _deletedFont Is Nothing Then _deletedFont = New Font(_view.Font, FontStyle.Strikeout)
                                                     e.CellStyle.Font = _deletedFont
                                                     e.CellStyle.ForeColor = SystemColors.GrayText
                                                 End If
                                                 If _view.Columns(e.ColumnIndex).Name = "COLUMN_ERRORBUTTON" AndAlso dataRow.Table.Columns.Contains("COLUMN_ERRORFLAG") AndAlso
                                                    Equals(dataRow("COLUMN_ERRORFLAG"), True) Then
                                                     e.CellStyle.BackColor = Color.Red
                                                     e.CellStyle.SelectionBackColor = Color.Red
                                                     e.Value = "!"
                                                     e.FormattingApplied = True
                                                 End If
                                             End Sub
            AddHandler _view.DataError, Sub(s, e)
                                            ' A value the cell cannot take (e.g. text in a number column) is refused, not thrown.
                                            e.ThrowException = False
                                        End Sub
        End Sub

        Private _deletedFont As Font
        Private _editCell As (Row As Integer, Column As Integer, Text As String) = (-1, -1, Nothing)

        ''' <summary>A cell's value as text, an empty (DBNull) value as "".</summary>
        Private Function CellText(rowIndex As Integer, columnIndex As Integer) As String
            If rowIndex < 0 OrElse columnIndex < 0 OrElse rowIndex >= _view.Rows.Count Then Return Nothing
            Return Convert.ToString(_view.Rows(rowIndex).Cells(columnIndex).Value, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The empty row at the end where a new row is typed. Mono's DataGridView adds stray empty rows of
        ''' its own through its new-row line, so the grid keeps this row in Data itself instead; it is
        ''' never marked changed, so the screens' saves pass over it until the user types into it.
        ''' </summary>
        Friend ReadOnly Property NewRowPlaceholder As DataRow
            Get
                Return _placeholder
            End Get
        End Property
        Private _placeholder As DataRow

        Private Sub RefreshPlaceholder()
            Dim isAddable = _isInsertable AndAlso _isEditable AndAlso Data IsNot Nothing AndAlso
                            ControlPermissions.CurrentPermissionType = PermissionType.Enabled
            If _placeholder IsNot Nothing AndAlso (_placeholder.RowState = DataRowState.Detached OrElse _placeholder.RowState = DataRowState.Deleted OrElse
                                                   _placeholder.Table IsNot Data) Then _placeholder = Nothing
            If isAddable AndAlso _placeholder Is Nothing Then
                Dim suppress = WFSV.IsSuppressEvents
                WFSV.IsSuppressEvents = True
                Try
                    _placeholder = Data.NewRow()
                    Data.Rows.Add(_placeholder)
                Finally
                    WFSV.IsSuppressEvents = suppress
                End Try
            ElseIf Not isAddable AndAlso _placeholder IsNot Nothing Then
                Data.Rows.Remove(_placeholder)
                _placeholder = Nothing
            End If
        End Sub

        Private Sub ShowMenu(column As GridColumn, rowIndex As Integer)
            Dim row = RowOf(rowIndex)
            Dim menu As New ContextMenuStrip
            For Each item In column.MenuItems
                Dim permission = item.ControlPermissions.CurrentPermissionType
                If permission = PermissionType.Hidden Then Continue For
                If item.VisibleColumn IsNot Nothing AndAlso Not Convert.ToBoolean(If(row.Value(item.VisibleColumn), False)) Then Continue For
                Dim menuItem As New ToolStripMenuItem(item.Caption) With {
                    .Enabled = permission = PermissionType.Enabled OrElse (permission = PermissionType.ReadOnly AndAlso Not item.IsDataAction),
                    .Font = If(item.ItemType = DropDownButtonMenuItemType.Default, New Font(_view.Font, FontStyle.Bold), _view.Font)}
                Dim itemName = item.Name
                AddHandler menuItem.Click, Sub(s, e) RaiseEvent_(Sub() RaiseEvent ButtonClick(Me, itemName, row))
                menu.Items.Add(menuItem)
            Next
            If menu.Items.Count = 0 Then Return
            Dim cell = _view.GetCellDisplayRectangle(column.GridViewColumn.Index, rowIndex, False)
            menu.Show(_view, New Point(cell.Left, cell.Bottom))
        End Sub

        ''' <summary>Shows the sums of the Sum columns under the grid.</summary>
        Private Sub UpdateSummary()
            Dim sums = _columns.Where(Function(c) c.SummaryType = ColumnSummaryType.Sum).ToList()
            _summary.Visible = sums.Count > 0 AndAlso Data IsNot Nothing
            If Not _summary.Visible Then Return
            Dim parts As New List(Of String)
            For Each column In sums
                Dim total As Decimal = 0
                If Data.Columns.Contains(column.ColumnName) Then
                    For Each row As DataRow In Data.Rows
                        If row.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(row(column.ColumnName)) Then total += Convert.ToDecimal(row(column.ColumnName))
                    Next
                End If
                parts.Add($"{If(column.Caption, column.ColumnName).Replace(vbCrLf, " ")}: {total.ToString(If(column.SummaryFormatString, column.FormatString))}")
            Next
            _summary.Text = String.Join("    ", parts)
        End Sub
    End Class

End Namespace
