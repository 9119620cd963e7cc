Imports System.IO
Imports PdfSharp.Fonts

Namespace Rendering

    ''' <summary>
    ''' Gives PDFsharp the font files it draws with: DejaVu Sans, found at run time among the
    ''' machine's fonts (Debian's fonts-dejavu-core), or Arial from the Windows fonts folder.
    ''' </summary>
    Friend Class FontResolver
        Implements IFontResolver

        ''' <summary>
        ''' Family name that both the PDF fonts and the printer and screen fonts are created with;
        ''' for PDFsharp, ResolveTypeface below maps every family to the files FindFontFiles picked.
        ''' </summary>
        Public Const FAMILY_NAME As String = "DejaVu Sans"
        Private Shared ReadOnly _lock As New Object()
        ''' <summary>
        ''' Set by FindFontFiles while the lock is held, and afterwards only read by GetFont.
        ''' </summary>
        Private Shared _regularPath, _boldPath As String

        ''' <summary>Installs the resolver once, unless the program set one of its own.</summary>
        Public Shared Sub Install()
            SyncLock _lock
                ' Later calls return here too, because the first call set the resolver, so the
                ' folder search runs only while no resolver is set.
                If GlobalFontSettings.FontResolver IsNot Nothing Then Return
                FindFontFiles()
                GlobalFontSettings.FontResolver = New FontResolver()
            End SyncLock
        End Sub

        Private Shared Sub FindFontFiles()
            Dim candidates As New List(Of String())
            ' Candidates are kept in search order and only the first one is used, so DejaVu Sans
            ' from these folders wins over Arial; each folder adds at most its first
            ' DejaVuSans.ttf.
            For Each folder In {"/usr/share/fonts", "/usr/local/share/fonts", "/usr/lib/mono"}
                If Not Directory.Exists(folder) Then Continue For
                Dim regular = Directory.GetFiles(folder, "DejaVuSans.ttf", SearchOption.AllDirectories).FirstOrDefault()
                If regular IsNot Nothing Then
                    Dim bold = Path.Combine(Path.GetDirectoryName(regular), "DejaVuSans-Bold.ttf")
                    ' If a folder has no bold file, bold text uses the regular file.
                    candidates.Add({regular, If(File.Exists(bold), bold, regular)})
                End If
            Next
            Dim windowsFonts = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)
            If Not String.IsNullOrEmpty(windowsFonts) AndAlso File.Exists(Path.Combine(windowsFonts, "arial.ttf")) Then
                candidates.Add({Path.Combine(windowsFonts, "arial.ttf"), Path.Combine(windowsFonts, "arialbd.ttf")})
            End If
            If candidates.Count = 0 Then Throw New FileNotFoundException("No font file for reports was found (install fonts-dejavu-core).")
            _regularPath = candidates(0)(0)
            ' Arial's bold file is checked only here, so if arialbd.ttf is missing, bold text also
            ' uses the regular file.
            _boldPath = If(File.Exists(candidates(0)(1)), candidates(0)(1), candidates(0)(0))
        End Sub

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            ' The family and italic are ignored: every request becomes one of two face names,
            ' which GetFont turns back into a file path.
            Return New FontResolverInfo(If(isBold, "Bold", "Regular"))
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            ' Any face name other than "Bold" reads the regular file; the file is read from disk
            ' on each request.
            Return File.ReadAllBytes(If(faceName = "Bold", _boldPath, _regularPath))
        End Function

    End Class

End Namespace
