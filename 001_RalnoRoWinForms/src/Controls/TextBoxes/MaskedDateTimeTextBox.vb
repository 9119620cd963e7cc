Imports System.Globalization

Namespace Controls.TextBoxes
    ''' <summary>
    ''' A date (T is Date?) typed as text and shown in FormatString; an empty or unreadable box
    ''' has the value Nothing.
    ''' </summary>
    Public Class MaskedDateTimeTextBox(Of T)
        Inherits MaskedTextBox(Of T)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Day first unless a screen sets another format; Value reads and writes with it.
        ''' </summary>
        Public Property FormatString As String = "dd/MM/yyyy"

        Public Property Value As T
            Get
                Dim result As Date
                Dim text As String = InnerTextBox.Text.Trim()
                ' A box that is empty or holds only spaces has no date.
                If text = "" Then Return Nothing
                ' The exact FormatString is tried first; only if that fails is any form the
                ' current culture accepts taken, so loosely typed dates still read.
                If Date.TryParseExact(text, FormatString, CultureInfo.CurrentCulture, DateTimeStyles.None, result) OrElse Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, result) Then
                    ' Boxing and casting back to T works for the Date and Date? that T stands for.
                    Return CType(CObj(result), T)
                End If
                Return Nothing
            End Get
            Set(value As T)
                If value Is Nothing Then
                    InnerTextBox.Text = ""
                Else
                    ' A set value is always written in FormatString, whatever form the text had
                    ' before.
                    InnerTextBox.Text = CDate(CObj(value)).ToString(FormatString, CultureInfo.CurrentCulture)
                End If
            End Set
        End Property
    End Class
End Namespace
