Namespace Controls.TextBoxes
    ''' <summary>
    ''' Common base of the typed text boxes, whose value is of type T.
    ''' </summary>
    Public MustInherit Class MaskedTextBox(Of T)
        Inherits BaseTextBox
    End Class
End Namespace
