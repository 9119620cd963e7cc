Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.DateTimePickers
    ''' <summary>
    ''' A date and time chosen from a calendar or typed in FormatString. The tick box beside the date
    ''' clears it, so Value is Nothing while it is unticked. ValueChanged is held back while
    ''' WFSV.IsSuppressEvents is set.
    ''' </summary>
    Public Class DateTimePicker
        Inherits BaseControl

        Private ReadOnly _picker As New System.Windows.Forms.DateTimePicker With {.Dock = DockStyle.Fill, .ShowCheckBox = True, .Checked = False, .Format = DateTimePickerFormat.Custom}
        Private _prevValue As Date? = Nothing
        Private _lastValue As Date? = Nothing
        Private _isLoading As Boolean = False

        Public Event ValueChanged(sender As Object, e As EventArgs)
        Public Event EnterKeyPressed(sender As Object, e As EventArgs)

        Public Sub New()
            MyBase.New()
            Me.Height = 20
            Me.FormatString = "dd/MM/yyyy HH:mm"
            Me.Controls.Add(_picker)
            AddHandler _picker.ValueChanged, AddressOf Picker_ValueChanged
            ' Mono raises no ValueChanged when the check box is ticked, so a click or key checks too.
            AddHandler _picker.MouseUp, AddressOf Picker_ValueChanged
            AddHandler _picker.KeyUp, AddressOf Picker_ValueChanged
            AddHandler _picker.KeyDown, AddressOf Picker_KeyDown
        End Sub

        Public Property IsRequired As Boolean = False
        Public Property MinValue As Date = Date.MinValue
        Public Property MaxValue As Date = Date.MaxValue

        ''' <summary>
        ''' The value the screen loaded, kept by the screen for comparison.
        ''' </summary>
        Public Property InitialValue As Date?

        Public Property FormatString As String
            Get
                Return _picker.CustomFormat
            End Get
            Set(value As String)
                _picker.CustomFormat = value
            End Set
        End Property

        Public Property Value As Date?
            Get
                If Not _picker.Checked Then Return Nothing
                Return _picker.Value
            End Get
            Set(value As Date?)
                _isLoading = True
                Try
                    If value.HasValue Then
                        If value.Value < _picker.MinDate OrElse value.Value > _picker.MaxDate Then
                            _picker.Checked = False
                        Else
                            _picker.Value = value.Value
                            _picker.Checked = True
                        End If
                    Else
                        _picker.Checked = False
                    End If
                Finally
                    _isLoading = False
                End Try
                CheckValueChanged()
            End Set
        End Property

        Public ReadOnly Property HasTextChanged As Boolean
            Get
                Return Not Nullable.Equals(Value, _prevValue)
            End Get
        End Property

        Public Sub ResetPrevText()
            _prevValue = Value
        End Sub

        Private Sub CheckValueChanged()
            Dim current As Date? = Value
            If Nullable.Equals(current, _lastValue) Then Exit Sub
            _lastValue = current
            If IsRaisingEvents Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub Picker_ValueChanged(sender As Object, e As EventArgs)
            If Not _isLoading Then CheckValueChanged()
        End Sub

        Private Sub Picker_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            _picker.Focus()
        End Sub

        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
            _picker.Enabled = Not isReadOnly
        End Sub
    End Class

    ''' <summary>
    ''' A date without its time of day; the screens treat it as a DateTimePicker too.
    ''' </summary>
    Public Class DatePicker
        Inherits DateTimePicker

        Public Sub New()
            MyBase.New()
            Me.FormatString = "dd/MM/yyyy"
        End Sub
    End Class
End Namespace
