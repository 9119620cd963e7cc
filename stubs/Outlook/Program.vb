' Stand-in for Outlook, as EmailHelper.OpenOutlookMessage (002) drives it. Started without a draft
' (the code's Process.Start("outlook.exe")) it stays running, so that the code finds a process
' named OUTLOOK in its session. Started again with a new draft's command line
' (/c ipm.note /m to;to?cc=..&bcc=..&subject=..&body=.. /a "file") it writes that draft, decoded
' as the code encodes it, and a copy of the attached file into a new folder under the
' repository's run/outlook/, and ends.
Imports System.IO

Module Program

    Sub Main(args As String())
        If Array.IndexOf(args, "ipm.note") < 0 Then Threading.Thread.Sleep(Threading.Timeout.Infinite)

        Dim m As Integer = Array.IndexOf(args, "/m"), a As Integer = Array.IndexOf(args, "/a")
        Dim mailto As String = If(m >= 0 AndAlso m + 1 < args.Length AndAlso m + 1 <> a, args(m + 1), "")
        ' The recipients stand before the first "?" (the code adds it after them), the fields after.
        Dim q As Integer = mailto.IndexOf("?"c), eq As Integer = mailto.IndexOf("="c)
        Dim fields As New Dictionary(Of String, String) From {{"to", ""}, {"cc", ""}, {"bcc", ""}, {"subject", ""}, {"body", ""}}
        If q >= 0 AndAlso (eq < 0 OrElse q < eq) Then fields("to") = mailto.Substring(0, q) : mailto = mailto.Substring(q + 1)
        For Each part As String In mailto.Split("&"c)
            Dim kv As String() = part.Split({"="c}, 2)
            If kv.Length = 2 Then fields(kv(0).ToLowerInvariant()) = Decode(kv(1))
        Next

        Dim exe As String = Process.GetCurrentProcess().MainModule.FileName
        Dim folder As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(exe), "..", "..", "..", "run", "outlook", Date.Now.ToString("yyyyMMdd-HHmmss-fff")))
        Directory.CreateDirectory(folder)
        Dim attachment As String = If(a >= 0 AndAlso a + 1 < args.Length, args(a + 1), Nothing)
        If attachment IsNot Nothing Then File.Copy(attachment, Path.Combine(folder, Path.GetFileName(attachment)))
        File.WriteAllText(Path.Combine(folder, "draft.txt"),
            $"To: {fields("to")}{vbLf}Cc: {fields("cc")}{vbLf}Bcc: {fields("bcc")}{vbLf}Subject: {fields("subject")}{vbLf}Attachment: {Path.GetFileName(attachment)}{vbLf}{vbLf}{fields("body")}")
    End Sub

    ''' <summary>Undoes the code's encoding of a subject or body (space, "&amp;", CRLF and ",").</summary>
    Private Function Decode(text As String) As String
        Return text.Replace("%2C", ",").Replace("%0D", vbCrLf).Replace("%26", "&").Replace("%20", " ")
    End Function

End Module
