Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.Labels
    ''' <summary>
    ''' A caption. A vertical label paints its text turned a quarter to the left.
    ''' </summary>
    Public Class Label
        Inherits BaseControl

        Private ReadOnly _label As New System.Windows.Forms.Label With {.Dock = DockStyle.Fill, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .UseMnemonic = False}
        Private _textOrientation As Orientation = Orientation.Horizontal

        Public Sub New()
            MyBase.New()
            Me.DefaultTabStop = False
            Me.Controls.Add(_label)
            AddHandler _label.Paint, AddressOf Label_Paint
            AddHandler _label.Click, Sub(s, e) Me.OnClick(e)
        End Sub

        Public Overrides Property Caption As String
            Get
                Return _label.Text
            End Get
            Set(value As String)
                _label.Text = value
                If Me.AutoSize Then Me.Size = Me.GetPreferredSize(Size.Empty)
                _label.Invalidate()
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

        ''' <summary>
        ''' Markup shown as its plain text (tags removed).
        ''' </summary>
        Public Property Html As String
            Get
                Return Caption
            End Get
            Set(value As String)
                Caption = System.Text.RegularExpressions.Regex.Replace(If(value, ""), "<[^>]*>", "")
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment
            Get
                Return _label.TextAlign
            End Get
            Set(value As ContentAlignment)
                _label.TextAlign = value
            End Set
        End Property

        Public Property TextOrientation As Orientation
            Get
                Return _textOrientation
            End Get
            Set(value As Orientation)
                _textOrientation = value
                _label.Invalidate()
            End Set
        End Property

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Return _label.GetPreferredSize(proposedSize)
        End Function

        ''' <summary>
        ''' A larger font makes the label as tall as its text needs: text that does not fit is not drawn.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            Me.Height = Math.Max(Me.Height, TextRenderer.MeasureText("Ag", _label.Font).Height + Me.Padding.Vertical)
        End Sub

        Private Sub Label_Paint(sender As Object, e As PaintEventArgs)
            If _textOrientation <> Orientation.Vertical Then Exit Sub
            ' The horizontal text is cleared and the caption drawn bottom to top.
            e.Graphics.Clear(_label.BackColor)
            e.Graphics.TranslateTransform(0, _label.Height)
            e.Graphics.RotateTransform(-90)
            TextRenderer.DrawText(e.Graphics, _label.Text, _label.Font, New Rectangle(0, 0, _label.Height, _label.Width), _label.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            e.Graphics.ResetTransform()
        End Sub

        ''' <summary>
        ''' A label has nothing to lock, so read-only leaves it as it is.
        ''' </summary>
        Protected Overrides Sub OnReadOnlyChanged(isReadOnly As Boolean)
        End Sub
    End Class
End Namespace
