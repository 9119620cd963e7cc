Imports System.Reflection
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Controls.Grids
    ''' <summary>
    ''' Shows a DataTable's rows in the columns of a Grid_Columns type (its Shared GridColumn
    ''' properties, in declaration order). The grid keeps its cells and the table in step both ways:
    ''' an edit goes into the row, and a change made to the table shows. A row the user changes gets
    ''' COLUMN_HASCHANGED set, the grid becomes dirty and GridChanged is raised; typing in the empty
    ''' last line adds a row to the table. A row
    ''' whose COLUMN_ISDELETED is set is struck through; one whose COLUMN_ERRORFLAG is set shows "!"
    ''' in COLUMN_ERRORBUTTON. The grid's permission decides whether rows can be edited (read-only
    ''' leaves buttons usable); new rows can be added only while IsInsertable.
    ''' </summary>
    Public Class Grid
        Inherits BaseControl

        Public Const COLUMN_ISVALID As String = "COLUMN_ISVALID"
        ''' <summary>
        ''' The grid sets this flag only when the table has a column of this name. A table without
        ''' it still takes edits, but gets no per-row changed flag.
        ''' </summary>
        Public Const COLUMN_HASCHANGED As String = "COLUMN_HASCHANGED"
        Public Const COLUMN_ISDELETED As String = "COLUMN_ISDELETED"
        ''' <summary>
        ''' The flag is read only in View_CellFormatting, where it paints the COLUMN_ERRORBUTTON
        ''' cell, and only when the table has the flag column.
        ''' </summary>
        Public Const COLUMN_ERRORFLAG As String = "COLUMN_ERRORFLAG"
        Public Const COLUMN_ERRORBUTTON As String = "COLUMN_ERRORBUTTON"
        Public Const COLUMN_ERRORTEXT As String = "COLUMN_ERRORTEXT"
        ''' <summary>
        ''' SortUp and SortDown do nothing unless the data table has a column of this name.
        ''' </summary>
        Private Const SORT_ORDER_COLUMN As String = "SORTORDER"

        ''' <summary>
        ''' WithEvents lets the Handles clauses below receive this view's cell, sort, focus and
        ''' mouse events.
        ''' </summary>
        Private WithEvents _view As New DataGridView
        ''' <summary>
        ''' Docked under the grid and hidden until UpdateSummary finds at least one Sum column in
        ''' the data.
        ''' </summary>
        Private ReadOnly _summaryLabel As New System.Windows.Forms.Label With {.Dock = DockStyle.Bottom, .Height = 18, .Visible = False, .TextAlign = ContentAlignment.MiddleRight}
        ''' <summary>
        ''' Parent columns in the accessor's order. Each one is matched to its view column by
        ''' ColumnName, and IsInitialised is True once this list holds any.
        ''' </summary>
        Private ReadOnly _columns As New List(Of GridColumn)
        Private ReadOnly _accessor As Type
        Private _data As DataTable
        ''' <summary>
        ''' True while the grid itself writes cells or table rows, so that View_CellValueChanged and
        ''' Data_RowChanged skip those writes instead of echoing them back. Code that may run nested
        ''' saves and restores the old value instead of clearing it.
        ''' </summary>
        Private _isLoading As Boolean = False
        Private _isInsertable As Boolean = False
        ''' <summary>
        ''' True only when the grid's current permission is FullAccess. It decides cell locking, the
        ''' empty new-row line and whether data-action and delete buttons show.
        ''' </summary>
        Private _isEditable As Boolean = True
        ''' <summary>
        ''' Set while CellValueChanged and GridChanged are being raised, so that values the handlers
        ''' write are not taken as new user edits.
        ''' </summary>
        Private _isRaisingChange As Boolean = False
        ''' <summary>
        ''' Maps each table row to the view line showing it, so a change made to the table finds its
        ''' line without a search. The empty new-row line is never in this map, because its Tag is
        ''' Nothing.
        ''' </summary>
        Private ReadOnly _rowMap As New Dictionary(Of DataRow, DataGridViewRow)
        ''' <summary>
        ''' The empty last line where a new row is typed; Nothing whenever ApplyEditable offers no
        ''' such line.
        ''' </summary>
        Private _newRow As DataGridViewRow = Nothing
        ''' <summary>
        ''' The table row most recently created from the empty line. It stays set until the current
        ''' cell moves to another row or the row is deleted.
        ''' </summary>
        Private _pendingNewRow As DataRow = Nothing
        ' Child rows (a hierarchy grid): the lines of the current row, shown under the grid.
        Private WithEvents _childView As DataGridView
        Private ReadOnly _childColumns As New List(Of GridColumn)
        Private _childData As DataTable
        ''' <summary>
        ''' Name of the parent row's field whose value selects the child rows; Nothing when the grid
        ''' has no child rows.
        ''' </summary>
        Private ReadOnly _parentRelationField As String
        Private ReadOnly _childRelationField As String

        Public Event ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Public Event GridChanged(sender As Object, row As GridRow)
        Public Event RowClick(sender As Object, column As GridColumn, row As GridRow)
        Public Event RowDoubleClick(sender As Object, row As GridRow)
        Public Event ChildRowDoubleClick(sender As Object, row As GridRow)
        Public Event CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
        Public Event CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

        ''' <summary>
        ''' Only the name, accessor, key field, security level and the security group arguments are
        ''' taken here. The columns themselves are built later, by Initialise.
        ''' </summary>
        Public Sub New(configName As String, accessor As Type, primaryKeyField As String,
                       Optional securityLevel As PermissionType = PermissionType.FullAccess,
                       Optional allowInsert As Boolean = False,
                       Optional allowDelete As Boolean = False,
                       Optional allowUpdate As Boolean = False,
                       Optional allowMultiSelectedCellEdit As Boolean = False,
                       Optional allowDynamicColumns As Boolean = False,
                       Optional allowOutstandingSortAndGroup As Boolean = False,
                       Optional utilitySecurityGroup As String = Nothing,
                       Optional isFilteredByResults As Boolean = False,
                       Optional initialFilter As Object = Nothing,
                       Optional initialSort As Object = Nothing,
                       Optional widget As Object = Nothing,
                       Optional allowGridDesignMode As Boolean = False,
                       Optional showGridDesignButtons As Boolean = False,
                       Optional SecurityGroup As String = Nothing,
                       Optional SecurityGroupCode As String = Nothing,
                       Optional integration As Boolean = False,
                       Optional addCaption As String = Nothing,
                       Optional editCaption As String = Nothing,
                       Optional tabOnEnter As Boolean = False,
                       Optional addPermissionCaption As String = Nothing)
            MyBase.New()
            Me.Name = configName
            Me.KeyField = primaryKeyField
            _accessor = accessor
            ' A hierarchy grid names, after the group, the child key and the fields pairing a row
            ' with its child rows (parent's field, child's field).
            _parentRelationField = TryCast(initialSort, String)
            ' TryCast leaves either field Nothing when its argument is not a String, and
            ' ShowChildRows then shows no child grid.
            _childRelationField = TryCast(widget, String)
            Me.IsStretchy = True
            Me.Dock = DockStyle.Fill

            With _view
                .Dock = DockStyle.Fill
                .AutoGenerateColumns = False
                ' Lines are added only by the grid's own code (AddViewRow and ApplyEditable),
                ' never by the view's built-in new-row line. This way every line's Tag is known: a
                ' DataRow, or Nothing for the empty line.
                .AllowUserToAddRows = False
                .AllowUserToOrderColumns = False
                ' Deletion goes only through DeleteCurrentRow, which removes the row from the
                ' table so the grid and the data stay in step.
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .RowHeadersWidth = 24
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .MultiSelect = False
                ' Editing starts on a keystroke or F2, so a single click only selects a cell.
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                .BackgroundColor = SystemColors.Window
            End With
            Me.Controls.Add(_view)
            Me.Controls.Add(_summaryLabel)

            ControlPermissions.DesignPermissionType = securityLevel
            ' The first group given wins, in the order SecurityGroupCode, SecurityGroup,
            ' utilitySecurityGroup. For example, (Nothing, "A", "B") gives "A".
            Dim group As String = If(SecurityGroupCode, If(SecurityGroup, utilitySecurityGroup))
            If Not String.IsNullOrEmpty(group) Then ControlPermissions.SecurityGroup = group
        End Sub

#Region " Properties "

        Public Property KeyField As String

        Public ReadOnly Property IsInitialised As Boolean
            Get
                ' An accessor with no GridColumn members leaves this False, so every call to
                ' RefreshGrid runs Initialise again.
                Return _columns.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' True once the user has changed, added or deleted a row since the data was loaded.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' The setter runs ApplyEditable, so the empty line appears or disappears at once, without
        ''' a reload.
        ''' </summary>
        Public Property IsInsertable As Boolean
            Get
                Return _isInsertable
            End Get
            Set(value As Boolean)
                _isInsertable = value
                ApplyEditable()
            End Set
        End Property

        Public ReadOnly Property Data As DataTable
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Failed rows of the last save, merged back by the screen on the next load.
        ''' </summary>
        Public Property ErrorData As DataTable
        Public Property ErrorCount As Integer
        Public Property SuccessCount As Integer
        Public Property SaveErrorMessage As String

        Public ReadOnly Property HasError As Boolean
            Get
                Return ErrorCount > 0
            End Get
        End Property

        ''' <summary>
        ''' These flags do not exclude each other: with ErrorCount 2 and SuccessCount 3, HasError
        ''' and IsPartialSuccess are True and IsSuccess is False.
        ''' </summary>
        Public ReadOnly Property IsSuccess As Boolean
            Get
                Return ErrorCount = 0
            End Get
        End Property

        ''' <summary>
        ''' At least one row of the last save went through (the screens run their post-save work on it).
        ''' </summary>
        Public ReadOnly Property IsPartialSuccess As Boolean
            Get
                Return SuccessCount > 0
            End Get
        End Property

        Public ReadOnly Property Columns As List(Of GridColumn)
            Get
                Return _columns
            End Get
        End Property


        ''' <summary>
        ''' The current row, or Nothing. With isEndEdit the cell being edited is ended first, so
        ''' the row holds what was typed.
        ''' </summary>
        Public ReadOnly Property CurrentRow(Optional isEndEdit As Boolean = False) As GridRow
            Get
                ' EndEdit commits the editor's text through View_CellValueChanged into the DataRow
                ' before the GridRow is built.
                If isEndEdit AndAlso _view.IsCurrentCellInEditMode Then _view.EndEdit()
                If _view.CurrentRow Is Nothing Then Return Nothing
                ' Each call wraps the current view line in a new GridRow; nothing is cached
                ' between calls.
                Return New GridRow(Me, _view.CurrentRow)
            End Get
        End Property

        Public ReadOnly Property IsCurrentRowNew As Boolean
            Get
                Dim row As GridRow = CurrentRow()
                Return row IsNot Nothing AndAlso row.IsNewRow
            End Get
        End Property

#End Region

#Region " Loading "

        ''' <summary>
        ''' Builds the grid's columns from the Grid_Columns type.
        ''' </summary>
        Public Sub Initialise()
            ' _isLoading keeps the column work from being read as user edits, and the Finally
            ' clears it even when a member's value cannot be read.
            _isLoading = True
            Try
                _view.Columns.Clear()
                _columns.Clear()

                ' ColumnsOf gives the Shared properties first, then the Shared fields. A member
                ' whose value is Nothing is skipped and gets no column.
                For Each member As Object In ColumnsOf(_accessor)
                    Dim column As GridColumn = CType(member, GridColumn)
                    If column Is Nothing Then Continue For
                    column.Grid = Me
                    _columns.Add(column)
                    _view.Columns.Add(CreateViewColumn(column))
                Next

                ' Left-pinned columns come first and stay in view; right-pinned ones go last.
                Dim order As New List(Of GridColumn)
                ' Where keeps declaration order within each group. Columns A (None), B (Left), C
                ' (Right) and D (Left) therefore show as B, D, A, C.
                order.AddRange(_columns.Where(Function(c) c.PinnedPosition = PinnedColumnPosition.Left))
                order.AddRange(_columns.Where(Function(c) c.PinnedPosition = PinnedColumnPosition.None))
                order.AddRange(_columns.Where(Function(c) c.PinnedPosition = PinnedColumnPosition.Right))
                ' Only DisplayIndex changes. Each view column's Index keeps declaration order,
                ' which ReplaceWithTextColumn uses when it puts a column back.
                For i As Integer = 0 To order.Count - 1
                    _view.Columns(order(i).ColumnName).DisplayIndex = i
                Next
                ' Freezing holds a column in place when scrolling sideways. This relies on the
                ' left group having been moved to the front by the DisplayIndex pass above.
                For Each column As GridColumn In order.Where(Function(c) c.PinnedPosition = PinnedColumnPosition.Left)
                    _view.Columns(column.ColumnName).Frozen = True
                Next
            Finally
                _isLoading = False
            End Try

            ' Permissions are applied only after the view columns exist, because
            ' ApplyColumnPermission skips any column the view does not contain.
            ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' A Grid_Columns type holds its columns as Shared properties or as Public Shared fields.
        ''' </summary>
        Private Shared Function ColumnsOf(accessor As Type) As IEnumerable(Of Object)
            ' Properties of any visibility are read, but only public fields. GetValue(Nothing)
            ' works because all of them are static.
            Return accessor.GetProperties(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).
                Where(Function(p) p.PropertyType Is GetType(GridColumn)).Select(Function(p) p.GetValue(Nothing)).
                Concat(accessor.GetFields(BindingFlags.Public Or BindingFlags.Static).Where(Function(f) f.FieldType Is GetType(GridColumn)).Select(Function(f) f.GetValue(Nothing)))
        End Function

        Private Function CreateViewColumn(column As GridColumn, Optional isText As Boolean = False) As DataGridViewColumn
            Dim viewColumn As DataGridViewColumn
            ' isText forces a text column whatever the column's kind. ReplaceWithTextColumn uses
            ' this for a tick-box column whose data is not Boolean.
            Select Case If(isText, ColumnType.Text, column.ColumnType)
                Case ColumnType.Button, ColumnType.DeleteButton, ColumnType.DropDownButton
                    ' UseColumnTextForButtonValue shows the header text on every button of the
                    ' column, which is why the header itself is left blank below.
                    viewColumn = New DataGridViewButtonColumn With {.Text = column.HeaderText, .UseColumnTextForButtonValue = True, .FlatStyle = FlatStyle.Standard}
                Case ColumnType.Boolean
                    viewColumn = New DataGridViewCheckBoxColumn
                Case ColumnType.ComboBox
                    ' The ComboBoxCell template turns a stored value into its display text and
                    ' back. DisplayStyle Nothing draws the cell without a drop-down arrow until it
                    ' is edited.
                    viewColumn = New DataGridViewComboBoxColumn With {.CellTemplate = New ComboBoxCell, .ValueMember = column.DropDownValueMember, .DisplayMember = column.DropDownDisplayMember, .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing, .FlatStyle = FlatStyle.Flat}
                Case Else
                    ' TextCell takes over the parsing of typed dates for this column's cells.
                    viewColumn = New DataGridViewTextBoxColumn With {.CellTemplate = New TextCell}
                    ' A MaxLength of zero or less leaves the view's default input limit.
                    If column.MaxLength.HasValue AndAlso column.MaxLength.Value > 0 Then CType(viewColumn, DataGridViewTextBoxColumn).MaxInputLength = column.MaxLength.Value
            End Select

            viewColumn.Name = column.ColumnName
            viewColumn.HeaderText = If(column.IsAnyButton, "", column.HeaderText)
            ' Clicking a header sorts only text, number and tick-box columns; button and list
            ' columns do not sort.
            viewColumn.SortMode = If(column.IsAnyButton OrElse column.ColumnType = ColumnType.ComboBox, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
            ' Buttons carry no data value and so get no DataPropertyName. Every cell is written by
            ' FillCells, because the view has no data source.
            If Not column.IsAnyButton Then viewColumn.DataPropertyName = column.ColumnName
            If column.Width.HasValue Then
                viewColumn.Width = column.Width.Value
            Else
                ' With no fixed width, the column shares the spare width with the other fill
                ' columns and never shrinks below 60 pixels.
                viewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                viewColumn.MinimumWidth = 60
            End If
            viewColumn.DefaultCellStyle.Alignment = ToCellAlignment(column.Alignment)
            ' FormatString wins over EditFormatString for display, and TextCell later parses typed
            ' dates back with this same format.
            viewColumn.DefaultCellStyle.Format = If(column.FormatString, column.EditFormatString)
            If column.IsWorkingColumn Then viewColumn.Visible = False
            Return viewColumn
        End Function

        Private Shared Function ToCellAlignment(alignment As ContentAlignment) As DataGridViewContentAlignment
            ' The cast holds because both enums use the same bit values (TopLeft 1, MiddleCenter
            ' 32, BottomLeft 256), so MiddleRight 64 maps to MiddleRight 64.
            Return CType(CInt(alignment), DataGridViewContentAlignment)
        End Function

        ''' <summary>
        ''' Shows the rows of data. Unsaved changes are dropped.
        ''' </summary>
        Public Sub RefreshGrid(data As DataTable, Optional childData As DataTable = Nothing)
            ' The first load builds the columns, so a screen may call RefreshGrid without calling
            ' Initialise first.
            If Not IsInitialised Then Initialise()
            _isLoading = True
            Try
                ' A pending edit is cancelled, not committed, so text typed into the old lines
                ' never lands in the table being replaced.
                If _view.IsCurrentCellInEditMode Then _view.CancelEdit()
                ' Unhook detaches the old table's events and clears every line, the empty new-row
                ' line included.
                Unhook()
                _data = data
                ' Lists are rebound only after _data is set, because WithCurrentValues takes the
                ' value type of an empty list from the new table's column.
                For Each column As GridColumn In _columns.Where(Function(c) c.ColumnType = ColumnType.ComboBox)
                    BindCombo(column)
                Next
                If data IsNot Nothing Then
                    For Each column As GridColumn In _columns
                        If Not data.Columns.Contains(column.ColumnName) Then Continue For
                        If column.DefaultValue IsNot Nothing Then
                            Try
                                ' The column's default goes onto the table, so rows the table
                                ' creates start with it. An ArgumentException from the DataColumn
                                ' is ignored, and the table keeps its old default.
                                data.Columns(column.ColumnName).DefaultValue = column.DefaultValue
                            Catch ex As ArgumentException
                            End Try
                        End If
                        Dim dataType As Type = data.Columns(column.ColumnName).DataType
                        ' A tick-box column over, for example, Integer data becomes a text column
                        ' that shows its numbers.
                        If TypeOf _view.Columns(column.ColumnName) Is DataGridViewCheckBoxColumn AndAlso dataType IsNot GetType(Boolean) Then ReplaceWithTextColumn(column)
                        ' ValueType tells each cell what to parse typed text into, such as Decimal
                        ' for a money column, and lets TextCell recognise Date columns.
                        If Not column.IsAnyButton AndAlso column.ColumnType <> ColumnType.ComboBox Then _view.Columns(column.ColumnName).ValueType = dataType
                    Next
                    For Each row As DataRow In data.Rows
                        ' Rows deleted but not yet accepted stay in the table but get no line.
                        If row.RowState <> DataRowState.Deleted Then AddViewRow(row)
                    Next
                    ' The handlers are attached after the lines exist, and Unhook removes them on
                    ' the next load, so reloading the same table does not attach a second set.
                    AddHandler data.RowChanged, AddressOf Data_RowChanged
                    AddHandler data.RowDeleted, AddressOf Data_RowDeleted
                    AddHandler data.TableCleared, AddressOf Data_TableCleared
                End If
            Finally
                _isLoading = False
            End Try
            ' The child rows follow the current row of the new data; ShowChildRows clears or hides
            ' them as needed.
            _childData = childData
            ShowChildRows()
            UpdateSummary()
            ' Permissions are applied last. Through ApplyEditable this also adds the empty new-row
            ' line, now that _data is set.
            ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' A tick box column whose data is not True/False shows its values as text instead.
        ''' </summary>
        Private Sub ReplaceWithTextColumn(column As GridColumn)
            Dim old As DataGridViewColumn = _view.Columns(column.ColumnName)
            Dim index As Integer = old.Index
            Dim displayIndex As Integer = old.DisplayIndex
            Dim frozen As Boolean = old.Frozen
            _view.Columns.Remove(old)
            Dim replacement As DataGridViewColumn = CreateViewColumn(column, isText:=True)
            ' The replacement goes back at the old Index so column positions stay as before.
            ' DisplayIndex and Frozen are copied because a new column has neither.
            _view.Columns.Insert(index, replacement)
            replacement.DisplayIndex = displayIndex
            replacement.Frozen = frozen
            ' The new column starts editable and visible, so the column's permission is applied to
            ' it again.
            ApplyColumnPermission(column)
        End Sub

        ''' <summary>
        ''' Empties the grid.
        ''' </summary>
        Public Sub Clear()
            _isLoading = True
            Try
                If _view.IsCurrentCellInEditMode Then _view.CancelEdit()
                Unhook()
                ' With _data set to Nothing, ApplyEditable below neither adds nor removes a line:
                ' Unhook already dropped the empty line.
                _data = Nothing
                IsDirty = False
            Finally
                _isLoading = False
            End Try
            UpdateSummary()
            ApplyEditable()
        End Sub

        Private Sub Unhook()
            If _data IsNot Nothing Then
                RemoveHandler _data.RowChanged, AddressOf Data_RowChanged
                RemoveHandler _data.RowDeleted, AddressOf Data_RowDeleted
                RemoveHandler _data.TableCleared, AddressOf Data_TableCleared
            End If
            ' Clearing the view also removes the empty line, which is why _newRow and
            ' _pendingNewRow are reset with it.
            _view.Rows.Clear()
            _rowMap.Clear()
            _newRow = Nothing
            _pendingNewRow = Nothing
        End Sub

        Private Sub AddViewRow(row As DataRow)
            ' A new line goes just above the empty line so that line stays last. With 3 data lines
            ' and the empty line at index 3, a row added to the table goes to index 3 and the
            ' empty line moves to 4.
            Dim index As Integer = If(_newRow Is Nothing, _view.Rows.Count, _newRow.Index)
            _view.Rows.Insert(index, 1)
            Dim viewRow As DataGridViewRow = _view.Rows(index)
            viewRow.Tag = row
            ' The map entry lets later table changes, deletes and FillCells calls find this line
            ' directly.
            _rowMap(row) = viewRow
            FillCells(viewRow, row)
        End Sub

        ''' <summary>
        ''' Copies the row's values into its cells (the empty last line shows the default values).
        ''' </summary>
        Private Sub FillCells(viewRow As DataGridViewRow, row As DataRow)
            ' The old flag is restored rather than cleared, because callers such as RefreshGrid
            ' and ApplyEditable are already loading.
            Dim wasLoading As Boolean = _isLoading
            _isLoading = True
            Try
                For Each column As GridColumn In _columns
                    ' Buttons hold no data, and columns the table lacks are left as they are.
                    If column.IsAnyButton OrElse _data Is Nothing OrElse Not _data.Columns.Contains(column.ColumnName) Then Continue For
                    ' For the empty line (row Nothing), the column's own default wins, then the
                    ' table column's default. DBNull becomes Nothing so the cell shows empty.
                    Dim value As Object = If(row Is Nothing, If(column.DefaultValue, _data.Columns(column.ColumnName).DefaultValue), row(column.ColumnName))
                    viewRow.Cells(column.ColumnName).Value = If(value Is DBNull.Value, Nothing, value)
                Next
            Finally
                _isLoading = wasLoading
            End Try
            ' A line that is not in the view has Index -1 and cannot be redrawn.
            If viewRow.Index >= 0 Then _view.InvalidateRow(viewRow.Index)
        End Sub

        Private Sub Data_RowChanged(sender As Object, e As DataRowChangeEventArgs)
            ' Writes the grid makes itself arrive here with _isLoading set and are skipped, so a
            ' cell edit written into the row is not copied back onto its cell.
            If _isLoading Then Exit Sub
            Dim viewRow As DataGridViewRow = Nothing
            ' A known row is redrawn from the table. An unknown row gets a line only when it was
            ' just added; other actions on an unknown row are ignored.
            If _rowMap.TryGetValue(e.Row, viewRow) Then
                FillCells(viewRow, e.Row)
            ElseIf e.Action = DataRowAction.Add Then
                AddViewRow(e.Row)
            End If
            UpdateSummary()
        End Sub

        Private Sub Data_RowDeleted(sender As Object, e As DataRowChangeEventArgs)
            Dim viewRow As DataGridViewRow = Nothing
            ' No _isLoading check here: deletes made through DeleteCurrentRow also arrive here and
            ' remove their line.
            If Not _rowMap.TryGetValue(e.Row, viewRow) Then Exit Sub
            _rowMap.Remove(e.Row)
            ' A deleted pending row stops being pending, so IsPendingNewRow cannot match a removed
            ' row.
            If e.Row Is _pendingNewRow Then _pendingNewRow = Nothing
            If viewRow.Index >= 0 Then
                ' An open edit on the line is cancelled first, so the line is not removed while
                ' its cell is still being edited.
                If _view.CurrentRow Is viewRow AndAlso _view.IsCurrentCellInEditMode Then _view.CancelEdit()
                _view.Rows.Remove(viewRow)
            End If
            UpdateSummary()
        End Sub

        Private Sub Data_TableCleared(sender As Object, e As DataTableClearEventArgs)
            ' Clearing the table reloads the grid from the now-empty table and hooks its events
            ' again. Only the empty line is left, and only when rows can be inserted.
            RefreshGrid(_data)
        End Sub

        Public Sub ResetCounts()
            ' Zeroing both counts makes IsSuccess True and HasError and IsPartialSuccess False
            ' until the next save sets them.
            ErrorCount = 0
            SuccessCount = 0
        End Sub

        ''' <summary>
        ''' Sets the rows of a combo box column's list.
        ''' </summary>
        Public Sub SetComboData(column As GridColumn, data As DataTable)
            column.ComboData = data
            ' Before Initialise the list is only stored; RefreshGrid binds it once the columns
            ' exist.
            If IsInitialised Then BindCombo(column)
        End Sub

        ''' <summary>
        ''' Replaces the list of the combo box cell being edited (Nothing empties it).
        ''' </summary>
        Public Sub RebindCombo(data As DataTable)
            Dim cell As DataGridViewComboBoxCell = TryCast(_view.CurrentCell, DataGridViewComboBoxCell)
            If cell Is Nothing Then Exit Sub
            ' FindColumn searches parent columns only, and the current cell is always in the
            ' parent grid.
            Dim column As GridColumn = FindColumn(cell.OwningColumn.Name)
            cell.ValueMember = column.DropDownValueMember
            cell.DisplayMember = column.DropDownDisplayMember
            ' The cell gets its own list, which overrides the column's list for this cell only.
            cell.DataSource = WithCurrentValues(column, data)
            ' The open editor was filled from the old list, so it is filled again now.
            CType(cell, ComboBoxCell).FillEditor()
        End Sub

        Private Sub BindCombo(column As GridColumn)
            Dim viewColumn As DataGridViewComboBoxColumn = TryCast(_view.Columns(column.ColumnName), DataGridViewComboBoxColumn)
            ' A column that has been replaced by a text column has no list to bind.
            If viewColumn Is Nothing Then Exit Sub
            viewColumn.DataSource = WithCurrentValues(column, column.ComboData)
            viewColumn.ValueMember = column.DropDownValueMember
            viewColumn.DisplayMember = column.DropDownDisplayMember
        End Sub

        ''' <summary>
        ''' The list, with an empty entry, so an empty cell is a valid choice.
        ''' </summary>
        Private Function WithCurrentValues(column As GridColumn, data As DataTable) As DataTable
            Dim list As DataTable
            ' With no list, an empty two-column table is built. Its value column is typed like the
            ' data column, so that stored values and list values are compared alike.
            If data Is Nothing Then
                list = New DataTable
                list.Columns.Add(column.DropDownValueMember, If(_data IsNot Nothing AndAlso _data.Columns.Contains(column.ColumnName), _data.Columns(column.ColumnName).DataType, GetType(Object)))
                list.Columns.Add(column.DropDownDisplayMember, GetType(String))
            Else
                ' A given list is copied, so the blank entry inserted below never touches the
                ' caller's table.
                list = data.Copy()
            End If
            Dim empty As DataRow = list.NewRow()
            ' The blank row at position 0 has no values set. FindRow never matches a null value,
            ' so an empty cell shows blank, and picking this row stores its ValueMember value.
            list.Rows.InsertAt(empty, 0)
            Return list
        End Function

        ''' <summary>
        ''' A list cell that shows the display text of the list row holding its value and stores the
        ''' value of the row picked (Mono's own list cell shows the bare value and stores the text).
        ''' </summary>
        Private Class ComboBoxCell
            Inherits DataGridViewComboBoxCell

            Private ReadOnly Property List As DataTable
                Get
                    Return TryCast(DataSource, DataTable)
                End Get
            End Property

            Private Function FindRow(value As Object) As DataRow
                If List Is Nothing OrElse value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
                ' Values are compared as text, so an Integer 5 in the cell matches a Long 5 or the
                ' string "5" in the list. When the list repeats a value, the first match wins.
                Return List.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) Convert.ToString(r(ValueMember)) = Convert.ToString(value))
            End Function

            Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
                Dim row As DataRow = FindRow(value)
                ' The stored value is swapped for the matching row's display text before the usual
                ' formatting. A value missing from the list shows as itself: 7 against the list {1
                ' Open, 2 Closed} shows "7".
                Return MyBase.GetFormattedValue(If(row Is Nothing, value, row(DisplayMember)), rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
            End Function

            Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
                ' The base fills the editor from the cell's binding, and FillEditor then replaces
                ' the items with plain strings so the editor's index lines up with List.Rows.
                FillEditor()
            End Sub

            ''' <summary>
            ''' The editor lists the display texts of the list's rows, the cell's own selected.
            ''' </summary>
            Friend Sub FillEditor()
                Dim editor As ComboBox = TryCast(DataGridView?.EditingControl, ComboBox)
                If editor Is Nothing OrElse List Is Nothing Then Exit Sub
                ' The editor is unbound first, because a ComboBox with a DataSource does not allow
                ' its Items to be cleared.
                editor.DataSource = Nothing
                editor.Items.Clear()
                For Each row As DataRow In List.Rows
                    editor.Items.Add(Convert.ToString(row(DisplayMember)))
                Next
                Dim current As DataRow = FindRow(Value)
                ' Items were added in row order, so the editor's index equals the index in
                ' List.Rows; -1 leaves nothing selected.
                editor.SelectedIndex = If(current Is Nothing, -1, List.Rows.IndexOf(current))
            End Sub

            Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
                Dim editor As ComboBox = TryCast(DataGridView?.EditingControl, ComboBox)
                ' With no list, no editor or no valid selection, the usual parsing of the text
                ' runs instead.
                If List Is Nothing OrElse editor Is Nothing OrElse editor.SelectedIndex < 0 OrElse editor.SelectedIndex >= List.Rows.Count Then Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
                ' The selected index maps back to that list row's value: index 2 of [blank,
                ' Open=1, Closed=2] stores 2.
                Return List.Rows(editor.SelectedIndex)(ValueMember)
            End Function
        End Class

        ''' <summary>
        ''' A text cell that reads a typed date by the format its column shows (dd/MM/yyyy),
        ''' whatever the culture; Mono raises no CellParsing.
        ''' </summary>
        Private Class TextCell
            Inherits DataGridViewTextBoxCell

            Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
                Dim value As Date
                ' Only Date-typed columns that have a display format are parsed this way, by
                ' exactly that format, instead of by the culture's own date order.
                If OwningColumn?.ValueType Is GetType(Date) AndAlso Not String.IsNullOrEmpty(cellStyle.Format) AndAlso
                   Date.TryParseExact(CStr(formattedValue), cellStyle.Format, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, value) Then Return value
                ' Text that does not fit the format, and every non-date column, falls through to
                ' the usual parsing.
                Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
            End Function
        End Class

#End Region

#Region " Row actions "

        ''' <summary>
        ''' Removes the current row from the data (a new row is simply dropped).
        ''' </summary>
        Public Sub DeleteCurrentRow()
            Dim current As DataGridViewRow = _view.CurrentRow
            If current Is Nothing Then Exit Sub
            If _view.IsCurrentCellInEditMode Then _view.CancelEdit()
            Dim row As DataRow = TryCast(current.Tag, DataRow)
            ' The empty line has no DataRow, so it is reset to its defaults instead of being
            ' removed.
            If row Is Nothing Then
                FillCells(current, Nothing)
                Exit Sub
            End If
            ' Rows.Remove takes the row out of the table altogether, leaving no Deleted row to
            ' save. Its line then goes through Data_RowDeleted.
            row.Table.Rows.Remove(row)
            UpdateSummary()
        End Sub

        Public Sub RepaintCurrentRow()
            If _view.CurrentRow Is Nothing Then Exit Sub
            Dim row As DataRow = TryCast(_view.CurrentRow.Tag, DataRow)
            ' The cells are re-read from the table only for a live row. The empty line and deleted
            ' or detached rows are just redrawn.
            If row IsNot Nothing AndAlso row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached Then FillCells(_view.CurrentRow, row)
            _view.InvalidateRow(_view.CurrentRow.Index)
        End Sub

        ''' <summary>
        ''' Makes the row whose key is keyValue the current row.
        ''' </summary>
        Public Sub SelectRow(keyValue As Object)
            For Each viewRow As DataGridViewRow In _view.Rows
                Dim row As New GridRow(Me, viewRow)
                ' keyValue is converted to the type of the line's key before comparing, so the
                ' string "12" finds an Integer key 12. Lines whose key value is Nothing are
                ' skipped.
                If row.Value(KeyField) IsNot Nothing AndAlso row.Value(KeyField).Equals(CTypeDynamic(keyValue, row.Value(KeyField).GetType())) Then
                    ' The first visible column is used, because a hidden cell cannot be current.
                    ' With no visible column, nothing is selected.
                    Dim firstVisible As DataGridViewColumn = _view.Columns.GetFirstColumn(DataGridViewElementStates.Visible)
                    If firstVisible IsNot Nothing Then _view.CurrentCell = viewRow.Cells(firstVisible.Index)
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Moves the current row one place up (or down) in the SORTORDER column's order by
        ''' swapping its sort order with its neighbour's; both rows are marked changed.
        ''' </summary>
        Public Sub SortUp()
            MoveCurrentRow(-1)
        End Sub

        Public Sub SortDown()
            MoveCurrentRow(1)
        End Sub

        Private Sub MoveCurrentRow(offset As Integer)
            If _data Is Nothing OrElse Not _data.Columns.Contains(SORT_ORDER_COLUMN) OrElse _view.CurrentRow Is Nothing Then Exit Sub
            Dim index As Integer = _view.CurrentRow.Index
            Dim otherIndex As Integer = index + offset
            ' At the edges nothing moves: the first line cannot go up and the last line cannot go
            ' down.
            If otherIndex < 0 OrElse otherIndex >= _view.Rows.Count Then Exit Sub
            Dim row As DataRow = TryCast(_view.Rows(index).Tag, DataRow)
            Dim other As DataRow = TryCast(_view.Rows(otherIndex).Tag, DataRow)
            ' Neither line may be the empty new-row line, so the empty line keeps its place at the
            ' end.
            If row Is Nothing OrElse other Is Nothing Then Exit Sub
            Dim columnIndex As Integer = _view.CurrentCell.ColumnIndex

            Dim rowOrder As Object = row(SORT_ORDER_COLUMN)
            Dim otherOrder As Object = other(SORT_ORDER_COLUMN)
            ' Missing or equal sort orders fall back to the 1-based line positions. Moving the
            ' line at index 2 up gives it order 2 and gives the line at index 1 order 3.
            If rowOrder Is DBNull.Value OrElse otherOrder Is DBNull.Value OrElse rowOrder.Equals(otherOrder) Then
                rowOrder = index + 1
                otherOrder = otherIndex + 1
            End If
            ' These writes raise RowChanged while _isLoading is False, so Data_RowChanged refills
            ' both lines' cells and updates the summary.
            row(SORT_ORDER_COLUMN) = otherOrder
            other(SORT_ORDER_COLUMN) = rowOrder
            MarkChanged(row)
            MarkChanged(other)

            ' The two rows change places in the grid.
            Dim viewRow As DataGridViewRow = _view.Rows(index)
            ' Removing the line and inserting it at the neighbour's index swaps the two lines in
            ' either direction.
            _view.Rows.Remove(viewRow)
            _view.Rows.Insert(otherIndex, viewRow)
            IsDirty = True
            ' The same column stays current, now on the moved line.
            _view.CurrentCell = _view.Rows(otherIndex).Cells(columnIndex)
        End Sub

#End Region

#Region " Permissions "

        ''' <summary>
        ''' Applies the grid's permission: hidden, disabled, read-only (cells locked, buttons still
        ''' usable, no new rows) or editable; then each column's own.
        ''' </summary>
        Public Overrides Sub ApplyPermissionType()
            ' The base permission is applied first. The rest then reads the resulting
            ' CurrentPermissionType.
            MyBase.ApplyPermissionType()
            Dim permissionType As PermissionType = ControlPermissions.CurrentPermissionType
            ' Any level other than FullAccess, ReadOnly included, makes the grid non-editable.
            _isEditable = permissionType = PermissionType.FullAccess
            ApplyEditable()
            ' Child columns are included; ApplyColumnPermission only shows or hides them.
            For Each column As GridColumn In _columns.Concat(_childColumns)
                ApplyColumnPermission(column)
            Next
        End Sub

        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
            ' The grid locks its cells column by column, so buttons stay usable.
        End Sub

        Private Sub ApplyEditable()
            ' The empty last line where a new row is typed.
            Dim isWanted As Boolean = _isEditable AndAlso _isInsertable AndAlso _data IsNot Nothing
            ' The line is wanted only when the grid is editable, inserts are allowed and data is
            ' loaded.
            If isWanted AndAlso _newRow Is Nothing Then
                Dim wasLoading As Boolean = _isLoading
                ' _isLoading keeps any cell event raised while the line is added from being taken
                ' as typing.
                _isLoading = True
                Try
                    _view.Rows.Add()
                    _newRow = _view.Rows(_view.Rows.Count - 1)
                Finally
                    _isLoading = wasLoading
                End Try
                ' The new line shows the default values that will seed the row once the user types
                ' in it.
                FillCells(_newRow, Nothing)
            ElseIf Not isWanted AndAlso _newRow IsNot Nothing Then
                ' An open edit on the line is cancelled before the line is removed. An Index below
                ' 0 means the line has already left the view.
                If _view.CurrentRow Is _newRow AndAlso _view.IsCurrentCellInEditMode Then _view.CancelEdit()
                If _newRow.Index >= 0 Then _view.Rows.Remove(_newRow)
                _newRow = Nothing
            End If
        End Sub

        Friend Sub ApplyColumnPermission(column As GridColumn)
            If _childColumns.Contains(column) Then
                ' A child column (read-only rows) only shows or hides.
                If _childView IsNot Nothing Then _childView.Columns(column.ColumnName).Visible = Not column.IsWorkingColumn AndAlso column.ControlPermissions.CurrentPermissionType <> Security.PermissionType.AccessDenied
                Exit Sub
            End If
            If Not _view.Columns.Contains(column.ColumnName) Then Exit Sub
            Dim viewColumn As DataGridViewColumn = _view.Columns(column.ColumnName)
            Dim permissionType As PermissionType = column.ControlPermissions.CurrentPermissionType
            ' The level applied now is recorded on the column's permission helper.
            column.ControlPermissions.LastPermissionType = permissionType

            ' A headerless column (the error button) still hides by its design permission.
            Dim isVisible As Boolean = Not column.IsWorkingColumn AndAlso permissionType <> PermissionType.AccessDenied AndAlso
                                 Not (column.HeaderText Is Nothing AndAlso column.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied) AndAlso
                                 Not (column.IsAnyButton AndAlso (column.IsDataAction OrElse column.ColumnType = ColumnType.DeleteButton) AndAlso Not _isEditable)
            ' Visible is set only when it changes. For example, a DeleteButton column hides when
            ' the grid drops to ReadOnly and shows again at FullAccess.
            If viewColumn.Visible <> isVisible Then
                viewColumn.Visible = isVisible
                ' Mono does not share the width out again among the fill columns by itself.
                For Each fillColumn As DataGridViewColumn In _view.Columns
                    If fillColumn.AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then Continue For
                    fillColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    fillColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Next
            End If
            If column.IsAnyButton Then
                ' Button cells are always read-only; their clicks still arrive through
                ' CellContentClick.
                viewColumn.ReadOnly = True
            Else
                ' A data cell can be edited only when both the grid and the column have
                ' FullAccess.
                viewColumn.ReadOnly = Not _isEditable OrElse permissionType <> PermissionType.FullAccess
            End If
            ' Disabled levels grey the text, and Color.Empty falls back to the grid's own text
            ' colour.
            viewColumn.DefaultCellStyle.ForeColor = If(permissionType >= PermissionType.DisabledNoWhitewash, SystemColors.GrayText, Color.Empty)
        End Sub

        Private Function IsButtonUsable(column As GridColumn) As Boolean
            ' A button works below the disabled levels, ReadOnly included, but only while the grid
            ' control itself is enabled.
            Return column.ControlPermissions.CurrentPermissionType < PermissionType.DisabledNoWhitewash AndAlso Me.Enabled
        End Function

#End Region

#Region " Events "

        Private Function FindColumn(name As String) As GridColumn
            ' Returns Nothing for a name that is not a parent column.
            Return _columns.FirstOrDefault(Function(c) c.ColumnName = name)
        End Function

        Private Sub MarkChanged(row As DataRow)
            ' Sets the flag only when the table has the column, matching the checks in
            ' View_CellValueChanged.
            If row.Table.Columns.Contains(COLUMN_HASCHANGED) Then row(COLUMN_HASCHANGED) = True
        End Sub

        Private Sub View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellValueChanged
            ' Values a GridChanged handler sets on the row are not user changes.
            If _isLoading OrElse _isRaisingChange OrElse _data Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim viewRow As DataGridViewRow = _view.Rows(e.RowIndex)
            Dim name As String = _view.Columns(e.ColumnIndex).Name
            Dim row As DataRow = TryCast(viewRow.Tag, DataRow)

            ' The flag is set while the table is written, so Data_RowChanged does not copy the row
            ' back onto the cells in the middle of an edit.
            _isLoading = True
            Try
                If row Is Nothing Then
                    ' Typing in the empty last line adds the row, with the line's values.
                    row = _data.NewRow()
                    For Each column As GridColumn In _columns
                        If column.IsAnyButton OrElse Not _data.Columns.Contains(column.ColumnName) Then Continue For
                        ' Every cell of the line is copied, including values placed earlier by
                        ' SetNewLineValue, so defaults and a parent key go into the new row.
                        row(column.ColumnName) = If(viewRow.Cells(column.ColumnName).Value, DBNull.Value)
                    Next
                    If _data.Columns.Contains(COLUMN_HASCHANGED) Then row(COLUMN_HASCHANGED) = True
                    ' Rows.Add raises RowChanged with _isLoading set, so AddViewRow is skipped and
                    ' this line becomes the row's line.
                    _data.Rows.Add(row)
                    viewRow.Tag = row
                    _rowMap(row) = viewRow
                    ' The line is no longer the empty line; ApplyEditable below adds a fresh empty
                    ' line after it.
                    _newRow = Nothing
                    _pendingNewRow = row
                ElseIf _data.Columns.Contains(name) Then
                    row(name) = If(viewRow.Cells(e.ColumnIndex).Value, DBNull.Value)
                    If _data.Columns.Contains(COLUMN_HASCHANGED) Then row(COLUMN_HASCHANGED) = True
                End If
            Finally
                _isLoading = False
            End Try
            ApplyEditable()

            IsDirty = True
            UpdateSummary()
            Dim gridRow As New GridRow(Me, viewRow)
            ' Both events receive the same GridRow. While they run, any value their handlers write
            ' is ignored by this handler.
            _isRaisingChange = True
            Try
                RaiseEvent CellValueChanged(Me, FindColumn(name), gridRow)
                RaiseEvent GridChanged(Me, gridRow)
            Finally
                _isRaisingChange = False
            End Try
        End Sub

        Private Sub View_CurrentCellChanged(sender As Object, e As EventArgs) Handles _view.CurrentCellChanged
            ' A row added from the empty line stays new until the user moves to another row.
            If _pendingNewRow IsNot Nothing AndAlso (_view.CurrentRow Is Nothing OrElse _view.CurrentRow.Tag IsNot _pendingNewRow) Then _pendingNewRow = Nothing
            ' The child rows follow every move of the current cell, including moves within the
            ' same row.
            ShowChildRows()
        End Sub

        ''' <summary>
        ''' Shows the child rows of the current row (those whose relation field holds its value)
        ''' in the child columns (the accessor's nested Child type) under the grid.
        ''' </summary>
        Private Sub ShowChildRows()
            ' Child rows need the child data and both relation field names; without any of them,
            ' an existing child grid is hidden.
            If _childData Is Nothing OrElse _parentRelationField Is Nothing OrElse _childRelationField Is Nothing Then
                If _childView IsNot Nothing Then _childView.Visible = False
                Exit Sub
            End If
            ' The child grid is built on first use, with columns from the accessor's nested Child
            ' type if it has one.
            If _childView Is Nothing Then
                _childView = New DataGridView With {.Dock = DockStyle.Bottom, .Height = 160, .AutoGenerateColumns = False, .ReadOnly = True, .AllowUserToAddRows = False,
                    .AllowUserToDeleteRows = False, .RowHeadersWidth = 24, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .BackgroundColor = SystemColors.Window}
                Dim childType As Type = _accessor.GetNestedType("Child", BindingFlags.Public Or BindingFlags.NonPublic)
                If childType IsNot Nothing Then
                    For Each column As GridColumn In ColumnsOf(childType).Where(Function(c) c IsNot Nothing)
                        column.Grid = Me
                        _childColumns.Add(column)
                        _childView.Columns.Add(CreateViewColumn(column))
                    Next
                End If
                Me.Controls.Add(_childView)
                _childView.BringToFront()
                ' Docked controls are laid out from the back of the z-order to the front. Bringing
                ' the fill grid to the front last makes it take only the space left above the
                ' child grid.
                _view.BringToFront()
            End If
            ' Without Child columns the child grid stays hidden and is never filled.
            _childView.Visible = _childColumns.Count > 0
            If _childColumns.Count = 0 Then Exit Sub
            _childView.Rows.Clear()
            Dim parent As DataRow = If(_view.CurrentRow Is Nothing, Nothing, TryCast(_view.CurrentRow.Tag, DataRow))
            ' No parent row (the empty line, say), a deleted parent or a missing relation field
            ' leaves the child grid empty.
            If parent Is Nothing OrElse parent.RowState = DataRowState.Deleted OrElse Not parent.Table.Columns.Contains(_parentRelationField) OrElse Not _childData.Columns.Contains(_childRelationField) Then Exit Sub
            ' Keys are compared as text, so an Integer 42 on the parent matches a Long 42 or the
            ' string "42" on a child row.
            Dim key As String = Convert.ToString(parent(_parentRelationField))
            For Each row As DataRow In _childData.Rows
                If row.RowState = DataRowState.Deleted OrElse Convert.ToString(row(_childRelationField)) <> key Then Continue For
                Dim viewRow As DataGridViewRow = _childView.Rows(_childView.Rows.Add())
                viewRow.Tag = row
                For Each column As GridColumn In _childColumns.Where(Function(c) Not c.IsAnyButton AndAlso _childData.Columns.Contains(c.ColumnName))
                    viewRow.Cells(column.ColumnName).Value = If(row(column.ColumnName) Is DBNull.Value, Nothing, row(column.ColumnName))
                Next
            Next
        End Sub

        Private Sub ChildView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles _childView.CellContentClick
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim column As GridColumn = _childColumns.FirstOrDefault(Function(c) c.ColumnName = _childView.Columns(e.ColumnIndex).Name)
            ' Any button column of the child grid raises ButtonClick with the child row. A
            ' drop-down button here raises it too, instead of opening a menu.
            If column Is Nothing OrElse Not column.IsAnyButton OrElse Not IsButtonUsable(column) Then Exit Sub
            RaiseEvent ButtonClick(Me, column.ColumnName, New GridRow(Me, _childView.Rows(e.RowIndex)))
        End Sub

        Private Sub ChildView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _childView.CellDoubleClick
            If e.RowIndex < 0 Then Exit Sub
            RaiseEvent ChildRowDoubleClick(Me, New GridRow(Me, _childView.Rows(e.RowIndex)))
        End Sub

        ''' <summary>
        ''' A value a screen puts on the empty last line (a default, the parent's key) waits there:
        ''' the row is added, with it, once the user changes a cell of the line.
        ''' </summary>
        Friend Sub SetNewLineValue(cell As DataGridViewCell, value As Object)
            Dim wasLoading As Boolean = _isLoading
            _isLoading = True
            Try
                cell.Value = value
            Finally
                _isLoading = wasLoading
            End Try
        End Sub

        Friend Function IsPendingNewRow(row As DataRow) As Boolean
            Return row IsNot Nothing AndAlso row Is _pendingNewRow
        End Function

        Private Sub View_Sorted(sender As Object, e As EventArgs) Handles _view.Sorted
            ' The empty line for a new row stays last.
            If _newRow IsNot Nothing AndAlso _newRow.Index <> _view.Rows.Count - 1 Then
                _view.Rows.Remove(_newRow)
                _view.Rows.Add(_newRow)
            End If
        End Sub

        Private Sub View_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles _view.CurrentCellDirtyStateChanged
            ' Tick boxes and lists take effect at once rather than when the cell is left.
            If _view.IsCurrentCellDirty AndAlso (TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell OrElse TypeOf _view.CurrentCell Is DataGridViewComboBoxCell) Then
                ' CommitEdit puts the value into the cell at once, so CellValueChanged and the
                ' table write happen on the tick or the pick itself.
                _view.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub View_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellContentClick
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim column As GridColumn = FindColumn(_view.Columns(e.ColumnIndex).Name)
            ' Non-button cells and disabled buttons are ignored.
            If column Is Nothing OrElse Not column.IsAnyButton OrElse Not IsButtonUsable(column) Then Exit Sub
            Dim viewRow As DataGridViewRow = _view.Rows(e.RowIndex)
            ' The empty line has no Tag, so its buttons do nothing; CellPainting also draws them
            ' blank.
            If viewRow.Tag Is Nothing Then Exit Sub
            Dim row As New GridRow(Me, viewRow)
            ' A Nothing value in EnabledColumn counts as False, so the button works only where
            ' that value is True.
            If column.EnabledColumn IsNot Nothing AndAlso Not CBool(If(row.Value(column.EnabledColumn), False)) Then Exit Sub

            If column.ColumnType = ColumnType.DropDownButton Then
                ShowDropDownMenu(column, row, e)
            Else
                RaiseEvent ButtonClick(Me, column.ColumnName, row)
            End If
        End Sub

        Private Sub ShowDropDownMenu(column As GridColumn, row As GridRow, e As DataGridViewCellEventArgs)
            Dim menu As New ContextMenuStrip
            For Each item As DropDownButtonMenuItem In column.DropDownButtonMenuItems
                ' Each item decides for itself, from its permission, its data-action rule against
                ' the grid's editability, and its own EnabledColumn on this row.
                If Not item.IsShownFor(row, Not _isEditable) Then Continue For
                Dim itemName As String = item.Name
                ' Choosing the item raises ButtonClick with the item's name, not the column's, and
                ' with the row that was clicked.
                menu.Items.Add(item.Caption, Nothing, Sub(s, ev) RaiseEvent ButtonClick(Me, itemName, row))
            Next
            ' When no item is left to show, no menu opens.
            If menu.Items.Count = 0 Then Exit Sub
            Dim bounds As Rectangle = _view.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
            ' The menu opens at the bottom-left corner of the clicked cell.
            menu.Show(_view, New Point(bounds.Left, bounds.Bottom))
        End Sub

        Private Sub View_MouseDown(sender As Object, e As MouseEventArgs) Handles _view.MouseDown
            ' A click on a cell of a grid without the focus leaves, under Mono, the keyboard focus
            ' where it was (typing then goes nowhere); the grid takes it.
            If Not _view.ContainsFocus Then _view.Focus()
        End Sub

        Private Sub View_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellClick
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            ' RowClick is raised for every line, including the empty line; RowDoubleClick below
            ' skips the empty line.
            RaiseEvent RowClick(Me, FindColumn(_view.Columns(e.ColumnIndex).Name), New GridRow(Me, _view.Rows(e.RowIndex)))
        End Sub

        Private Sub View_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellDoubleClick
            If e.RowIndex < 0 OrElse _view.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub
            RaiseEvent RowDoubleClick(Me, New GridRow(Me, _view.Rows(e.RowIndex)))
        End Sub

        Private Sub View_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles _view.CellBeginEdit
            ' A tick box is edited without an editor control, so EditingControlShowing does not
            ' come for it; its edit start is raised here.
            Dim cell As DataGridViewCell = _view.Rows(e.RowIndex).Cells(e.ColumnIndex)
            ' EditType Nothing marks a cell with no editor control. Other cells raise the event
            ' from EditingControlShowing instead, so each edit raises it once.
            If cell.EditType Is Nothing Then RaiseEvent CellEditorInitialised(Me, FindColumn(cell.OwningColumn.Name), New GridRow(Me, cell.OwningRow))
        End Sub

        Private Sub View_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles _view.EditingControlShowing
            If _view.CurrentCell Is Nothing Then Exit Sub
            RaiseEvent CellEditorInitialised(Me, FindColumn(_view.CurrentCell.OwningColumn.Name), New GridRow(Me, _view.CurrentCell.OwningRow))
        End Sub

        Private Sub View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles _view.CellFormatting
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim row As DataRow = TryCast(_view.Rows(e.RowIndex).Tag, DataRow)
            ' Only lines holding a live row are styled; the empty line and removed rows keep the
            ' plain style.
            If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse row.RowState = DataRowState.Detached Then Exit Sub
            Dim table As DataTable = row.Table

            If _view.Columns(e.ColumnIndex).Name = COLUMN_ERRORBUTTON AndAlso table.Columns.Contains(COLUMN_ERRORFLAG) Then
                ' A DBNull flag counts as no error.
                Dim hasError As Boolean = row(COLUMN_ERRORFLAG) IsNot DBNull.Value AndAlso CBool(row(COLUMN_ERRORFLAG))
                e.Value = If(hasError, "!", "")
                e.CellStyle.ForeColor = Color.White
                ' White on red for an error. Without an error the cell is empty, on its normal
                ' background.
                e.CellStyle.BackColor = If(hasError, Color.Red, e.CellStyle.BackColor)
                e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' FormattingApplied keeps the view from formatting the replaced text again.
                e.FormattingApplied = True
            End If

            ' The strike-through applies to every cell of the row, the error button included.
            If table.Columns.Contains(COLUMN_ISDELETED) AndAlso row(COLUMN_ISDELETED) IsNot DBNull.Value AndAlso CBool(row(COLUMN_ISDELETED)) Then
                e.CellStyle.Font = New Font(_view.Font, FontStyle.Strikeout)
                e.CellStyle.ForeColor = SystemColors.GrayText
            End If

        End Sub

        Private Sub View_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles _view.CellPainting
            ' A button whose row does not allow it (its EnabledColumn is not True) shows as an
            ' empty cell; the empty last line shows no buttons.
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim column As GridColumn = FindColumn(_view.Columns(e.ColumnIndex).Name)
            If column Is Nothing OrElse Not column.IsAnyButton Then Exit Sub
            Dim row As New GridRow(Me, _view.Rows(e.RowIndex))
            If row.DataRow Is Nothing OrElse (column.EnabledColumn IsNot Nothing AndAlso Not CBool(If(row.Value(column.EnabledColumn), False))) Then
                ' Only the background is painted, and Handled stops the button from being drawn.
                ' Clicks on such cells are refused separately in View_CellContentClick.
                e.PaintBackground(e.CellBounds, False)
                e.Handled = True
            End If
        End Sub

        Private Sub View_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles _view.DataError, _childView.DataError
            ' A value the column cannot take (e.g. letters in a number) is refused and the user
            ' stays in the cell.
            e.ThrowException = False
            e.Cancel = True
        End Sub

        Private Sub View_Leave(sender As Object, e As EventArgs) Handles _view.Leave
            ' Leaving the grid commits the open edit, so a value typed just before focus moves
            ' away reaches the table.
            If _view.IsCurrentCellInEditMode Then _view.EndEdit()
        End Sub

        Private Sub UpdateSummary()
            Dim parts As New List(Of String)
            If _data IsNot Nothing Then
                ' Only Sum columns that the table actually has are totalled.
                For Each column As GridColumn In _columns.Where(Function(c) c.SummaryType = ColumnSummaryType.Sum AndAlso _data.Columns.Contains(c.ColumnName))
                    Dim total As Decimal = 0
                    For Each row As DataRow In _data.Rows
                        ' Deleted rows and null values are skipped, and each value goes through
                        ' Convert.ToDecimal: 1.5, null and 2 total 3.5.
                        If row.RowState <> DataRowState.Deleted AndAlso row(column.ColumnName) IsNot DBNull.Value Then total += Convert.ToDecimal(row(column.ColumnName))
                    Next
                    ' Line breaks in a header become spaces, so each part stays on the one summary
                    ' line.
                    Dim header As String = If(column.HeaderText, column.ColumnName).Replace(vbCrLf, " ").Replace(vbLf, " ")
                    ' The format is SummaryFormat, then FormatString, then "n". Under "n", a total
                    ' of 1234.5 shows with group separators and two decimals, for example 1,234.50
                    ' in an English culture.
                    parts.Add($"{header}: {total.ToString(If(column.SummaryFormat, If(column.FormatString, "n")))}")
                Next
            End If
            ' Parts are joined with five spaces. With no Sum column the text is empty and the
            ' label is hidden.
            _summaryLabel.Text = String.Join("     ", parts)
            _summaryLabel.Visible = parts.Count > 0
        End Sub

#End Region

    End Class
End Namespace
