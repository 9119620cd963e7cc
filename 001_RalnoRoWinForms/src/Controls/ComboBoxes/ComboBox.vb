Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.ComboBoxes
    ''' <summary>
    ''' A drop-down list filled from a DataTable: one column gives the values, another the text
    ''' shown. Nothing is selected at first; SelectedValue is Nothing while nothing is selected.
    ''' SelectedValueChanged is held back while WFSV.IsSuppressEvents is set.
    ''' </summary>
    Public Class ComboBox
        Inherits BaseControl

        Private ReadOnly _comboBox As New ListComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDown, .AutoCompleteMode = AutoCompleteMode.SuggestAppend, .AutoCompleteSource = AutoCompleteSource.ListItems}
        Private _isLoading As Boolean = False
        Private _lastValue As Object = Nothing

        ''' <summary>
        ''' The inner list, whose row is the one this control selects, never its CurrencyManager's
        ''' position: the position cannot stand at -1, so under Mono a cleared selection moves it to
        ''' row 0 and, when it stood on another row, selects row 0 from it.
        ''' </summary>
        Private Class ListComboBox
            Inherits System.Windows.Forms.ComboBox
            Protected Overrides ReadOnly Property AllowSelection As Boolean = False
        End Class

        Public Event SelectedValueChanged(sender As Object, e As EventArgs)
        Public Event EnterKeyPressed(sender As Object, e As EventArgs)

        Public Sub New()
            MyBase.New()
            Me.Height = 21
            Me.Controls.Add(_comboBox)
            AddHandler _comboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            AddHandler _comboBox.KeyDown, AddressOf ComboBox_KeyDown
            AddHandler _comboBox.Validated, AddressOf ComboBox_Validated
        End Sub

        Public Property IsRequired As Boolean = False
        Public Property FormatString As String

        Public Property IsAutoComplete As Boolean
            Get
                Return _comboBox.AutoCompleteMode <> AutoCompleteMode.None
            End Get
            Set(value As Boolean)
                _comboBox.AutoCompleteMode = If(value, AutoCompleteMode.SuggestAppend, AutoCompleteMode.None)
            End Set
        End Property

        ''' <summary>
        ''' Loads the rows; the previous selection is kept when its value is still in the list.
        ''' </summary>
        Public Sub Initialize(data As DataTable, valueMember As String, displayMember As String)
            Dim previous As Object = SelectedValue
            _isLoading = True
            Try
                _comboBox.DataSource = Nothing
                _comboBox.DisplayMember = displayMember
                _comboBox.ValueMember = valueMember
                ' A view of its own keeps this list's position apart from other lists on the same table.
                _comboBox.DataSource = If(data Is Nothing, Nothing, New DataView(data))
                _comboBox.SelectedIndex = -1
                If previous IsNot Nothing Then _comboBox.SelectedValue = previous
                If _comboBox.SelectedIndex < 0 Then _comboBox.Text = ""
            Finally
                _isLoading = False
            End Try
            CheckValueChanged()
        End Sub

        Public Property SelectedValue As Integer?
            Get
                If _comboBox.SelectedIndex < 0 OrElse _comboBox.SelectedValue Is DBNull.Value Then Return Nothing
                Return CInt(_comboBox.SelectedValue)
            End Get
            Set(value As Integer?)
                _isLoading = True
                Try
                    If Not value.HasValue Then
                        _comboBox.SelectedIndex = -1
                    Else
                        _comboBox.SelectedValue = value
                        If _comboBox.SelectedIndex < 0 Then _comboBox.SelectedValue = CTypeDynamic(value, ValueType())
                    End If
                    If _comboBox.SelectedIndex < 0 Then _comboBox.Text = ""
                Finally
                    _isLoading = False
                End Try
                CheckValueChanged()
            End Set
        End Property

        Public ReadOnly Property SelectedText As String
            Get
                If _comboBox.SelectedIndex < 0 Then Return Nothing
                Return _comboBox.Text
            End Get
        End Property

        Public ReadOnly Property SelectedDataRow As DataRow
            Get
                Dim rowView As DataRowView = TryCast(_comboBox.SelectedItem, DataRowView)
                If _comboBox.SelectedIndex < 0 OrElse rowView Is Nothing Then Return Nothing
                Return rowView.Row
            End Get
        End Property

        ''' <summary>
        ''' Empties the list and the selection.
        ''' </summary>
        Public Sub Clear()
            _isLoading = True
            Try
                _comboBox.DataSource = Nothing
                _comboBox.Items.Clear()
                _comboBox.Text = ""
            Finally
                _isLoading = False
            End Try
            CheckValueChanged()
        End Sub

        Private Function ValueType() As Type
            Dim view As DataView = TryCast(_comboBox.DataSource, DataView)
            Dim table As DataTable = If(view Is Nothing, Nothing, view.Table)
            If table Is Nothing OrElse Not table.Columns.Contains(_comboBox.ValueMember) Then Return GetType(Object)
            Return table.Columns(_comboBox.ValueMember).DataType
        End Function

        Private Sub CheckValueChanged()
            Dim current As Object = SelectedValue
            If Object.Equals(current, _lastValue) Then Exit Sub
            _lastValue = current
            If IsRaisingEvents Then RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs)
            If Not _isLoading Then CheckValueChanged()
        End Sub

        Private Sub ComboBox_Validated(sender As Object, e As EventArgs)
            ' Text typed that matches no item clears the selection.
            If _comboBox.SelectedIndex < 0 AndAlso _comboBox.Text <> "" Then
                Dim index As Integer = _comboBox.FindStringExact(_comboBox.Text)
                If index >= 0 Then _comboBox.SelectedIndex = index Else _comboBox.Text = ""
            End If
            CheckValueChanged()
        End Sub

        Private Sub ComboBox_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter AndAlso Not _comboBox.DroppedDown Then
                e.SuppressKeyPress = True
                RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            _comboBox.Focus()
        End Sub

        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
            _comboBox.Enabled = Not isReadOnly
        End Sub
    End Class
End Namespace
