Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace Controls.Buttons
    ''' <summary>
    ''' A push button. Clicking it raises Click with the button as sender. A data action (Save,
    ''' process buttons) is disabled where the user may only read; other buttons stay usable
    ''' unless the screen locks them (modal).
    ''' </summary>
    Public Class Button
        Inherits BaseControl

        Private ReadOnly _button As New System.Windows.Forms.Button With {.Dock = DockStyle.Fill, .UseVisualStyleBackColor = True}
        Private _defaultCaption As String = Nothing
        Private _isHighlighted As Boolean = False

        Public Sub New()
            MyBase.New()
            Me.Height = 29
            Me.Controls.Add(_button)
            AddHandler _button.Click, AddressOf Button_Click
        End Sub

        ''' <summary>
        ''' The inner button, for a form's AcceptButton and CancelButton.
        ''' </summary>
        Public ReadOnly Property ButtonControl As System.Windows.Forms.Button
            Get
                Return _button
            End Get
        End Property

        Public Shadows Event Click(sender As Object, e As EventArgs)

        Public Property IsDataAction As Boolean = False

        Public Property DropDownButtonMenuItems As List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem)

        ''' <summary>
        ''' The first caption given is kept as the default, which ResetCaption restores.
        ''' </summary>
        Public Overrides Property Caption As String
            Get
                Return _button.Text
            End Get
            Set(value As String)
                If _defaultCaption Is Nothing Then _defaultCaption = value
                _button.Text = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return Caption
            End Get
            Set(value As String)
                Caption = value
            End Set
        End Property

        Public Sub ResetCaption()
            _button.Text = _defaultCaption
        End Sub

        ''' <summary>
        ''' Gives the button the focus and marks it, so the user sees it is the one to press next,
        ''' until it is clicked or left.
        ''' </summary>
        Public Sub Highlight()
            _isHighlighted = True
            _button.BackColor = Color.Gold
            _button.UseVisualStyleBackColor = False
            Me.Select()
        End Sub

        Private Sub ClearHighlight()
            If Not _isHighlighted Then Exit Sub
            _isHighlighted = False
            _button.UseVisualStyleBackColor = True
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            ClearHighlight()
            MyBase.OnLeave(e)
        End Sub

        Public Sub PerformClick()
            _button.PerformClick()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            _button.Focus()
        End Sub

        Private Sub Button_Click(sender As Object, e As EventArgs)
            ClearHighlight()
            RaiseEvent Click(Me, e)
        End Sub

        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
            ' A screen's lock (modal) disables any button.
            _button.Enabled = Not (isReadOnly AndAlso (IsDataAction OrElse ControlPermissions.IsModal))
        End Sub
    End Class
End Namespace
