Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.Separators
    ''' <summary>
    ''' A horizontal rule across its cell.
    ''' </summary>
    Public Class Separator
        Inherits BaseControl

        Public Sub New()
            MyBase.New()
            Me.DefaultTabStop = False
            ' Ten pixels leave room for the two-line rule drawn at the middle.
            Me.Height = 10
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' Integer division: with Height 10, y is 5, so the dark line is on row 5 and the light
            ' one on row 6, which gives an etched look.
            Dim y As Integer = Me.Height \ 2
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, y, Me.Width, y)
            e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, y + 1, Me.Width, y + 1)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ' Repaints the whole control, so the rule follows the new width and middle.
            Me.Invalidate()
        End Sub
    End Class
End Namespace
