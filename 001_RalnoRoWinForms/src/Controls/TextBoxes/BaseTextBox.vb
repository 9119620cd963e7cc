Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.TextBoxes
    ''' <summary>
    ''' Common part of the text boxes: the inner box, TextChanged (held back while
    ''' WFSV.IsSuppressEvents is set), EnterKeyPressed, and the text seen at the last
    ''' ResetPrevText, which HasTextChanged compares against.
    ''' </summary>
    Public MustInherit Class BaseTextBox
        Inherits BaseControl

        ''' <summary>
        ''' Protected so the typed boxes can read and write the text directly; docked to fill so it
        ''' follows the control's size.
        ''' </summary>
        Protected ReadOnly InnerTextBox As New System.Windows.Forms.TextBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' Starts empty, so any text set before the first ResetPrevText makes HasTextChanged true.
        ''' </summary>
        Private _prevText As String = ""
        Private _readOnlyBackColor As Color = SystemColors.Control

        Public Event EnterKeyPressed(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Shadows the container's own event: subscribers are told of changes to the inner box's
        ''' text.
        ''' </summary>
        Public Shadows Event TextChanged(sender As Object, e As EventArgs)

        Protected Sub New()
            MyBase.New()
            Me.Height = 20
            Me.Controls.Add(InnerTextBox)
            AddHandler InnerTextBox.TextChanged, AddressOf InnerTextBox_TextChanged
            AddHandler InnerTextBox.KeyDown, AddressOf InnerTextBox_KeyDown
        End Sub

        Public Property IsRequired As Boolean = False

        Public Property MaxLength As Integer
            Get
                Return InnerTextBox.MaxLength
            End Get
            Set(value As Integer)
                ' Zero or a negative value sets 32767, the inner box's usual limit; setting 0
                ' reads back as 32767.
                InnerTextBox.MaxLength = If(value > 0, value, 32767)
            End Set
        End Property

        Public Property TextAlignment As HorizontalAlignment
            Get
                Return InnerTextBox.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                InnerTextBox.TextAlign = value
            End Set
        End Property

        Public Property ReadOnlyBackColor As Color
            Get
                Return _readOnlyBackColor
            End Get
            Set(value As Color)
                _readOnlyBackColor = value
                ' Applied at once only while read-only; otherwise it is kept for
                ' OnReadOnlyChanged.
                If InnerTextBox.ReadOnly Then InnerTextBox.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                MyBase.ForeColor = value
                ' The inner box paints the text, so it is given the color too.
                InnerTextBox.ForeColor = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return InnerTextBox.Text
            End Get
            Set(value As String)
                InnerTextBox.Text = value
            End Set
        End Property

        Public ReadOnly Property HasTextChanged As Boolean
            Get
                ' Compares with the snapshot only, so text edited and then put back as it was
                ' counts as unchanged.
                Return InnerTextBox.Text <> _prevText
            End Get
        End Property

        Public Sub ResetPrevText()
            _prevText = InnerTextBox.Text
        End Sub

        ''' <summary>
        ''' Leaves the caret at the end with nothing selected.
        ''' </summary>
        Public Sub ResetSelection()
            InnerTextBox.SelectionStart = InnerTextBox.TextLength
            InnerTextBox.SelectionLength = 0
        End Sub

        Public ReadOnly Property IsValueEmptyOrWhiteSpace As Boolean
            Get
                Return String.IsNullOrWhiteSpace(InnerTextBox.Text)
            End Get
        End Property

        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
            InnerTextBox.ReadOnly = isReadOnly
            ' Leaving read-only always restores the Window color, not any color the box had
            ' before.
            InnerTextBox.BackColor = If(isReadOnly, _readOnlyBackColor, SystemColors.Window)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Focus is passed on so that keys go to the inner box.
            InnerTextBox.Focus()
        End Sub

        Private Sub InnerTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Changes made while events are held back are dropped, not reported later.
            If IsRaisingEvents Then RaiseEvent TextChanged(Me, e)
        End Sub

        Private Sub InnerTextBox_KeyDown(sender As Object, e As KeyEventArgs)
            ' In a single-line box, Enter is swallowed, so no key sound, and reported as
            ' EnterKeyPressed; a multi-line box keeps Enter for new lines.
            If e.KeyCode = Keys.Enter AndAlso Not InnerTextBox.Multiline Then
                e.SuppressKeyPress = True
                RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
            End If
        End Sub
    End Class
End Namespace
