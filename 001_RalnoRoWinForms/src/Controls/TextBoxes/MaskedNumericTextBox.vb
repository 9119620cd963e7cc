Imports System.Globalization

Namespace Controls.TextBoxes
    ''' <summary>
    ''' A number of type T (Integer, Decimal). The text is shown in FormatString when the box is
    ''' left; an empty box has the value Nothing; a value outside MinValue to MaxValue is brought
    ''' back to the nearer limit when the box is left.
    ''' </summary>
    Public Class MaskedNumericTextBox(Of T As Structure)
        Inherits MaskedTextBox(Of T)

        Public Sub New()
            MyBase.New()
            Me.TextAlignment = HorizontalAlignment.Right
        End Sub

        Public Property FormatString As String
        Public Property MinValue As T?
        Public Property MaxValue As T?

        Public Property Value As T?
            Get
                Dim number As Decimal
                Dim text As String = InnerTextBox.Text.Trim()
                If text = "" Then Return Nothing
                If Not Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, number) Then
                    Dim digits As String = New String(text.Where(Function(c) Char.IsDigit(c) OrElse c = "."c OrElse c = "-"c).ToArray())
                    If Not Decimal.TryParse(digits, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return Nothing
                End If
                Return CType(Convert.ChangeType(number, GetType(T)), T)
            End Get
            Set(value As T?)
                InnerTextBox.Text = FormatValue(value)
            End Set
        End Property

        Private Function FormatValue(value As T?) As String
            If Not value.HasValue Then Return ""
            If String.IsNullOrEmpty(FormatString) Then Return value.Value.ToString()
            ' The screens give decimal boxes whole-number "d" formats, which only integers take.
            If FormatString.StartsWith("d", StringComparison.OrdinalIgnoreCase) Then Return Convert.ToInt64(value.Value).ToString(FormatString, CultureInfo.CurrentCulture)
            Return CType(CObj(value.Value), IFormattable).ToString(FormatString, CultureInfo.CurrentCulture)
        End Function

        Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
            Dim current As T? = Value
            If current.HasValue Then
                Dim number As Decimal = Convert.ToDecimal(current.Value)
                If MinValue.HasValue AndAlso number < Convert.ToDecimal(MinValue.Value) Then current = MinValue
                If MaxValue.HasValue AndAlso number > Convert.ToDecimal(MaxValue.Value) Then current = MaxValue
                Dim formatted As String = FormatValue(current)
                If formatted <> InnerTextBox.Text Then InnerTextBox.Text = formatted
            End If
            MyBase.OnValidating(e)
        End Sub
    End Class
End Namespace
