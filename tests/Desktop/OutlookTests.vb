' Email Quote's draft (EmailHelper.OpenOutlookMessage) against the Outlook stand-in, with
' stubs/Outlook/bin on PATH as the start command has it. Outlook is opened before the code looks for
' it, as Mono names a process it has just started after itself until the new program runs; one
' opened here is ended after each test. The collection runs on its own: the code reads the name of
' every process, which fails for one that ends meanwhile.
Imports System.IO
Imports Xunit
Imports ZALRONOR.Common.Helpers

Namespace Desktop

    <CollectionDefinition("Desktop", DisableParallelization:=True)>
    Public Class DesktopCollection
    End Class

    <Collection("Desktop")>
    Public Class OutlookTests
        Implements IDisposable

        Private ReadOnly _opened As Process

        Public Sub New()
            Dim bin As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "stubs", "Outlook", "bin"))
            Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
            If Outlook() IsNot Nothing Then Return
            _opened = Process.Start(Path.Combine(bin, "outlook.exe"))
            Dim until As Date = Date.Now.AddSeconds(20)
            Do Until Outlook() IsNot Nothing OrElse Date.Now > until
                Threading.Thread.Sleep(100)
            Loop
        End Sub

        ''' <summary>The process the code takes for Outlook: the first one named OUTLOOK in this session.</summary>
        Private Shared Function Outlook() As Process
            Return Process.GetProcesses().FirstOrDefault(Function(p) p.ProcessName.ToUpper() = "OUTLOOK" AndAlso p.SessionId = Process.GetCurrentProcess().SessionId)
        End Function

        <Fact>
        Public Sub OpenOutlookMessageLeavesTheDraftWithItsAttachment()
            Dim attachment As String = Path.Combine(Path.GetTempPath(), $"Quotation {Guid.NewGuid()}.pdf")
            File.WriteAllText(attachment, "%PDF-1.4 quotation")
            Dim eh As New EmailHelper With {.Subject = "Quotation 7, A & B", .Body = "Dear Sir," & vbCrLf & "see the attached."}
            eh.AddRecipient("client@example.com", "Client")
            eh.AddCCRecipient("office@example.com")
            eh.AddAttachment(attachment)

            Dim result = eh.OpenOutlookMessage()

            Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
            ' The running stand-in's program writes the draft beside its own checkout, in run/outlook.
            Dim drafts As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Outlook().MainModule.FileName), "..", "..", "..", "run", "outlook"))
            Dim copy As String = Nothing, until As Date = Date.Now.AddSeconds(20)
            Do Until copy IsNot Nothing OrElse Date.Now > until
                Threading.Thread.Sleep(100)
                copy = Directory.GetFiles(drafts, Path.GetFileName(attachment), SearchOption.AllDirectories).FirstOrDefault()
            Loop
            Dim draft As String = Path.Combine(Path.GetDirectoryName(copy), "draft.txt")
            Do Until File.Exists(draft) AndAlso New FileInfo(draft).Length > 0 OrElse Date.Now > until
                Threading.Thread.Sleep(100)
            Loop
            Assert.Equal($"To: client@example.com{vbLf}Cc: office@example.com{vbLf}Bcc: {vbLf}Subject: Quotation 7, A & B{vbLf}Attachment: {Path.GetFileName(attachment)}{vbLf}{vbLf}Dear Sir,{vbCrLf}see the attached.", File.ReadAllText(draft))
            Assert.Equal("%PDF-1.4 quotation", File.ReadAllText(copy))
        End Sub

        <Fact>
        Public Sub OpenOutlookMessageWithoutRecipientAsksForOne()
            Dim result = New EmailHelper With {.Subject = "Quotation"}.OpenOutlookMessage()

            Assert.Equal("You must enter at least one recipient", result.CriticalErrorMessage)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _opened?.Kill()
            _opened?.WaitForExit()
        End Sub

    End Class

End Namespace
