Namespace Controls.TextBoxes
    ''' <summary>
    ''' Free text. An empty box has the value Nothing.
    ''' </summary>
    Public Class NonMaskedTextBox
        Inherits BaseTextBox

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Value As String
            Get
                If InnerTextBox.Text = "" Then Return Nothing
                Return InnerTextBox.Text
            End Get
            Set(value As String)
                InnerTextBox.Text = If(value, "")
            End Set
        End Property

        Public Property IsMultiLine As Boolean
            Get
                Return InnerTextBox.Multiline
            End Get
            Set(value As Boolean)
                InnerTextBox.Multiline = value
                InnerTextBox.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
                InnerTextBox.AcceptsReturn = value
                ' A multi-line box takes the height of its absolute layout row, or fills a percent one.
                IsStretchy = value
            End Set
        End Property

        Public Property IsPassword As Boolean
            Get
                Return InnerTextBox.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                InnerTextBox.UseSystemPasswordChar = value
            End Set
        End Property
    End Class
End Namespace
