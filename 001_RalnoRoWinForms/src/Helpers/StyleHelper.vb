Namespace Helpers
    ''' <summary>
    ''' The program's fonts: one family in the sizes and styles the screens ask for. styleSize and
    ''' applyBold are other names some screens use for Size and bold.
    ''' </summary>
    Public NotInheritable Class StyleHelper
        Public Const FONT_FAMILY As String = "Segoe UI"

        Private Shared ReadOnly _fonts As New Dictionary(Of String, Font)

        Public Shared Function GetFont(Optional Size As Single = 8.25F, Optional bold As Boolean = False, Optional italic As Boolean = False,
                                       Optional styleSize As Single? = Nothing, Optional applyBold As Boolean? = Nothing) As Font
            Dim fontSize As Single = If(styleSize, Size)
            Dim isBold As Boolean = If(applyBold, bold)
            Dim style As FontStyle = If(isBold, FontStyle.Bold, FontStyle.Regular) Or If(italic, FontStyle.Italic, FontStyle.Regular)
            Dim key As String = $"{fontSize}|{CInt(style)}"
            SyncLock _fonts
                Dim font As Font = Nothing
                If Not _fonts.TryGetValue(key, font) Then
                    font = New Font(FONT_FAMILY, fontSize, style)
                    _fonts.Add(key, font)
                End If
                Return font
            End SyncLock
        End Function
    End Class
End Namespace
