' Builds an email from recipients, attachments and report attachments, then either sends it over
' SMTP or opens it as a new Outlook message. SMTP settings come from one remote server row, loaded
' lazily by Send unless a cache item was passed to the constructor. Send requires at least one To
' recipient and calls TrySend up to a set number of times. TrySend redirects everything to a
' configured test address, except alert emails, and writes the original recipients into the body.
' OpenOutlookMessage builds an outlook.exe command line from the same lists and allows at most one
' attachment.
Imports ZALRONOR.Common.DAL
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Services
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Interfaces

Namespace Global.ZALRONOR.Common.Helpers
    ''' <summary>
    ''' Facilitates creating and sending an email from the Solution. 
    ''' The facility supports adding regular attachments, freeform/SSRS reports as attachments, HTML format and recipient lists. 
    ''' It is important to limit the use of this feature server-side. Normally this would only be done for batch jobs and system administration
    ''' </summary>
    Public Class EmailHelper

#Region "Public Properties"

        Public Property Subject As String
        Public Property Body As String
        ''' <summary>
        ''' Attachments whose Content is Nothing are read from FileName only when the message is
        ''' sent or opened. The bytes are then cached back into Content.
        ''' </summary>
        Public Property Attachments As New List(Of EmailAttachment)
        Public Property IsHighPriority As Boolean
        ''' <summary>
        ''' Only OpenOutlookMessage reads this flag; Send always rejects an empty To list.
        ''' </summary>
        Public Property IsAllowBlankRecipient As Boolean
        ''' <summary>
        ''' When True, TrySend leaves the remote server's signature out of the body.
        ''' </summary>
        Public Property IsHideFooter As Boolean

#End Region

#Region "Readonly Properties"

        Public ReadOnly Property HasRecipient As Boolean
            Get
                Return _recipientList.Count > 0
            End Get
        End Property

        Public ReadOnly Property HasCCRecipient As Boolean
            Get
                Return _ccList.Count > 0
            End Get
        End Property

        Public ReadOnly Property HasBCCRecipient As Boolean
            Get
                Return _bccList.Count > 0
            End Get
        End Property

        Private ReadOnly Property IsAlertEmail As Boolean
            Get
                ' True only when there is exactly one To recipient and it equals
                ' RENNONOR.AlertEmailAddress. Such emails skip test-address redirection and go to
                ' the real recipients.
                Return _recipientList.Count = 1 AndAlso _recipientList(0).Address = RENNONOR.AlertEmailAddress
            End Get
        End Property

#End Region

#Region "Private Globals"

        ''' <summary>
        ''' Falls back to 1 when the caller gives no ID; Send uses it to load the remote server row.
        ''' </summary>
        Private ReadOnly _remoteServerID As Integer?
        Private ReadOnly _recipientList As New List(Of MailAddress)
        Private ReadOnly _ccList As New List(Of MailAddress)
        Private ReadOnly _bccList As New List(Of MailAddress)
        Private ReadOnly _replyToList As New List(Of MailAddress)
        Private ReadOnly _reportAttachments As New List(Of EmailReportAttachment)
        ''' <summary>
        ''' Holds the remote server data table; TrySend reads every SMTP setting from its first row.
        ''' </summary>
        Private _remoteServerCacheItem As CacheItem

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' A cache item passed here is used as given. Send does not check its Success or row count;
        ''' it checks only an item it loads itself.
        ''' </summary>
        Public Sub New(Optional ByVal remoteServerID As Integer? = Nothing, Optional ByVal remoteServerCacheItem As CacheItem = Nothing)
            Me._remoteServerID = If(remoteServerID, 1)
            Me._remoteServerCacheItem = remoteServerCacheItem
        End Sub

        ''' <summary>
        ''' Send checks that server details exist and that a recipient was added, then runs TrySend
        ''' up to attempts times. With attempts = 2 and two critical failures, TrySend runs twice
        ''' and the thread sleeps 1 second after each attempt, including the last. The second result
        ''' is then returned. If attempts is 0 or less, the loop never runs and Nothing is returned.
        ''' </summary>
        Public Function Send(Optional ByVal isBodyHtml As Boolean = True, Optional ByVal timeout As Integer? = Nothing, Optional ByVal attempts As Integer = 2) As JobHelperResult
            ' if not populated get RemoteServerCache item
            If Me._remoteServerCacheItem Is Nothing Then
                ' The loaded item is kept in the field, so later Send calls on this instance reuse
                ' it without another lookup.
                Me._remoteServerCacheItem = RENNONOR.DataLayer.RemoteServer.Get(Me._remoteServerID, Nothing)
                If Not Me._remoteServerCacheItem.Success Then
                    Return New JobHelperResult(Me._remoteServerCacheItem.ExtendedErrorMessage)
                ElseIf Not Me._remoteServerCacheItem.IsSingleRow Then
                    Return New JobHelperResult("An error occurred reading the Remote Server details: No Remote Server record found")
                End If
            End If

            ' sanity check and exit if no recipients have been added
            If Not Me.HasRecipient Then
                Return New JobHelperResult("No email recipients were added")
            End If

            Dim helperResult As JobHelperResult = Nothing
            ' Only results that JobHelperResult marks as critical cause a retry. Any other outcome
            ' leaves the loop at once.
            For i = 1 To attempts

                ' attempt to send this email
                helperResult = Me.TrySend(isBodyHtml, timeout)

                ' only return the result if there is no Critical error
                If Not helperResult.IsCriticalError Then
                    Return New JobHelperResult()
                End If

                ' if a Critical error get here and try wait for 1 second
                System.Threading.Thread.Sleep(1000)
            Next

            ' return the result of the last attempt
            Return helperResult

        End Function

        ''' <summary>
        ''' A Nothing address is ignored without error, and a Nothing display name falls back to the
        ''' address. An address that MailAddress cannot parse makes its constructor throw, and
        ''' nothing here catches that.
        ''' </summary>
        Public Sub AddRecipient(ByVal emailAddress As String, Optional ByVal displayName As String = Nothing)
            If displayName Is Nothing Then
                displayName = emailAddress
            End If
            If emailAddress IsNot Nothing Then
                Me._recipientList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        ''' <summary>
        ''' Same rules as AddRecipient, but the address goes to the CC list.
        ''' </summary>
        Public Sub AddCCRecipient(ByVal emailAddress As String, Optional ByVal displayName As String = Nothing)
            If displayName Is Nothing Then
                displayName = emailAddress
            End If
            If emailAddress IsNot Nothing Then
                Me._ccList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        ''' <summary>
        ''' Same rules as AddRecipient, but the address goes to the BCC list. These addresses appear
        ''' only as BCC when live recipients are used.
        ''' </summary>
        Public Sub AddBCCRecipient(ByVal emailAddress As String, Optional ByVal displayName As String = Nothing)
            If displayName Is Nothing Then
                displayName = emailAddress
            End If
            If emailAddress IsNot Nothing Then
                Me._bccList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        ''' <summary>
        ''' Reply-to addresses are copied onto the message in every sending mode, including when the
        ''' message is redirected to a test address.
        ''' </summary>
        Public Sub AddReplyToRecipient(ByVal emailAddress As String, Optional ByVal displayName As String = Nothing)
            If displayName Is Nothing Then
                displayName = emailAddress
            End If
            If emailAddress IsNot Nothing Then
                Me._replyToList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        ''' <summary>
        ''' Any exception from building the PDF report attachment is turned into a failed result. A
        ''' CacheItemException contributes its UserErrorMessage and any other exception its Message.
        ''' On success the result is empty.
        ''' </summary>
        Public Function AttachPDFReport(ByVal report As IReport) As JobHelperResult
            Try
                Me._reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF))
            Catch ex As CacheItemException
                Return New JobHelperResult($"An error occurred generating report data: {ex.UserErrorMessage}")
            Catch ex As Exception
                Return New JobHelperResult($"An error occurred attaching the report: {ex.Message}")
            End Try
            Return New JobHelperResult
        End Function

        ''' <summary>
        ''' Same handling as AttachPDFReport, but the report is rendered as XLSX.
        ''' </summary>
        Public Function AttachExcelReport(ByVal report As IReport) As JobHelperResult
            Try
                Me._reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.XLSX))
            Catch ex As CacheItemException
                Return New JobHelperResult($"An error occurred generating report data: {ex.UserErrorMessage}")
            Catch ex As Exception
                Return New JobHelperResult($"An error occurred attaching the report: {ex.Message}")
            End Try
            Return New JobHelperResult
        End Function

        ''' <summary>
        ''' Stores only the path. The file must still exist when the message is sent or opened,
        ''' because it is read at that point.
        ''' </summary>
        Public Sub AddAttachment(ByVal filePath As String)
            Dim attachment As New EmailAttachment With {
                .FileName = filePath,
                .Content = Nothing
                }
            Me.Attachments.Add(attachment)
        End Sub

        ''' <summary>
        ''' In-memory attachment: fileName only names the attachment, and content is used as given.
        ''' </summary>
        Public Sub AddAttachment(ByVal fileName As String, ByVal content As Byte())
            Dim attachment As New EmailAttachment With {
                .FileName = fileName,
                .Content = content
                }
            Me.Attachments.Add(attachment)
        End Sub

        ''' <summary>
        ''' Copies addresses from every row of a data table. Rows with a Nothing address are
        ''' skipped, and the display name may be Nothing. Each row goes to exactly one list.
        ''' </summary>
        Public Function AddRecipientData(ByVal cacheItem As CacheItem, ByVal emailAddressColumn As String, Optional ByVal displayNameColumn As String = Nothing, Optional ByVal isCCColumn As String = Nothing, Optional ByVal isBCCColumn As String = Nothing, Optional ByVal isReplyToColumn As String = Nothing) As JobHelperResult

            ' exit if unsuccessful result
            If Not cacheItem.Success Then
                Return New JobHelperResult(cacheItem.ExtendedErrorMessage)
            End If

            ' assume if no displayNameColumn the emailAddress should be used as the displayName
            If displayNameColumn Is Nothing Then
                displayNameColumn = emailAddressColumn
            End If

            Try
                ' A failure part way through, such as a DBNull in a flag column read as Boolean,
                ' jumps to the Catch. Rows already processed stay in their lists.
                For Each row As DataRow In cacheItem.Data.Rows
                    ' If displayNameColumn is nullable don't try enter a null
                    If row.Field(Of String)(emailAddressColumn) Is Nothing Then
                        Continue For
                    End If

                    ' create a new MailAddress and evaluate if is is to be added to:
                    ' cc
                    ' bcc
                    ' replyTo
                    ' recipientList
                    Dim mailAddress As New MailAddress(row.Field(Of String)(emailAddressColumn), row.Field(Of String)(displayNameColumn))
                    ' The flags are checked in the order CC, BCC, reply-to, and the first True
                    ' wins. A row flagged for both CC and BCC is added only to CC. A row with no
                    ' True flag becomes a To recipient.
                    If isCCColumn IsNot Nothing AndAlso row.Field(Of Boolean)(isCCColumn) Then
                        Me._ccList.Add(mailAddress)
                    ElseIf isBCCColumn IsNot Nothing AndAlso row.Field(Of Boolean)(isBCCColumn) Then
                        Me._bccList.Add(mailAddress)
                    ElseIf isReplyToColumn IsNot Nothing AndAlso row.Field(Of Boolean)(isReplyToColumn) Then
                        Me._replyToList.Add(mailAddress)
                    Else
                        Me._recipientList.Add(mailAddress)
                    End If
                Next

            Catch ex As Exception
                ' The error text puts two line breaks between the summary and the exception
                ' message.
                Return New JobHelperResult($"An error occurred generating the recipient list:{vbNewLine}{vbNewLine}{ex.Message}")
            End Try
            Return New JobHelperResult

        End Function

        Public Function OpenOutlookMessage() As JobHelperResult

            Dim localAttachmentsFiles As New List(Of String)

            ' Simple Attachments
            For Each email_attachment As EmailAttachment In Me.Attachments
                ' Path-based attachments are read here and their bytes are cached in Content. A
                ' copy of every attachment is written to the temp folder.
                If email_attachment.Content Is Nothing Then
                    Dim fileBytes As Byte()
                    Dim reader = New BinaryReader(File.OpenRead(email_attachment.FileName))
                    fileBytes = reader.ReadBytes(CType(reader.BaseStream.Length, Integer))
                    email_attachment.Content = fileBytes
                    reader.Close()
                    reader.Dispose()
                End If
                ' The attachment's FileName is combined with the temp folder. A FileName that is
                ' already a full path therefore keeps that path.
                Dim localFileName = Path.Combine(Path.GetTempPath(), email_attachment.FileName)
                File.WriteAllBytes(localFileName, email_attachment.Content)
                localAttachmentsFiles.Add(localFileName)
            Next

            ' Reports Attachments
            For Each email_attachment As EmailReportAttachment In Me._reportAttachments
                ' Report attachments are written to the temp folder from their ByteData.
                Dim localFileName = Path.Combine(Path.GetTempPath(), email_attachment.FileName)
                File.WriteAllBytes(Path.Combine(Path.GetTempPath(), localFileName), email_attachment.ByteData)
                localAttachmentsFiles.Add(localFileName)
            Next

            ' This check runs after every attachment has been written to the temp folder. With two
            ' attachments, both files are written and an error is then returned.
            If localAttachmentsFiles.Count > 1 Then
                Return New JobHelperResult("Only one Attachment is supported")
            End If

            Try

                ' The Outlook process must belong to the same Windows session as this process, so
                ' another user's Outlook is never used.
                Dim sessionId As Integer = Process.GetCurrentProcess.SessionId
                Dim outlookProcess As Process = Me.GetOutlookProcess(sessionId)

                ' If no Outlook process is found, outlook.exe is started and the process list is
                ' searched once more.
                If outlookProcess Is Nothing Then
                    ' Open Outloook
                    Process.Start("outlook.exe")
                    outlookProcess = Me.GetOutlookProcess(sessionId)
                End If

                If outlookProcess Is Nothing Then
                    Return New JobHelperResult("Unable to connect to Outlook for the current User")
                End If

                Dim toSubject As String = ""
                If Not String.IsNullOrEmpty(Me.Subject) Then
                    ' Subject is encoded into a local copy, so the helper keeps the original text
                    ' afterwards. Only space, "&" and "," are encoded, giving "A & B" →
                    ' "A%20%26%20B".
                    Dim encodedSubject As String = Me.Subject.Replace(" ", "%20")
                    encodedSubject = encodedSubject.Replace("&", "%26")
                    encodedSubject = encodedSubject.Replace(",", "%2C")
                    toSubject = "&subject=" & encodedSubject
                End If

                Dim bodySubject As String = ""
                If Not String.IsNullOrEmpty(Me.Body) Then
                    Dim encodedBody As String = Me.Body.Replace(" ", "%20")
                    encodedBody = encodedBody.Replace("&", "%26")
                    ' A CRLF becomes "%0D" only. Body is encoded into a local copy, as Subject is above.
                    encodedBody = encodedBody.Replace(vbCrLf, "%0D")
                    encodedBody = encodedBody.Replace(",", "%2C")
                    bodySubject = "&body=" & encodedBody
                End If

                Dim toEmailTo As String = ""
                ' Addresses are joined with ";" and followed by "?", which opens the query part
                ' for cc, bcc, subject and body. For To addresses A and B, CC C and subject "Hi
                ' there", the arguments end "/m A;B?cc=C&subject=Hi%20there".
                If Me._recipientList.Count > 0 Then
                    For Each recipient As MailAddress In Me._recipientList
                        If toEmailTo <> "" Then
                            toEmailTo &= ";"
                        End If
                        toEmailTo &= recipient.Address.ToString
                    Next
                    If toEmailTo <> "" Then
                        toEmailTo &= "?"
                    End If
                ElseIf Not Me.IsAllowBlankRecipient Then
                    Return New JobHelperResult("You must enter at least one recipient")
                End If

                ' The first CC address starts the "cc=" key, and later ones are joined with ";".
                Dim toEmailCC As String = ""
                For Each recipient As MailAddress In Me._ccList
                    If toEmailCC = "" Then
                        toEmailCC = "cc="
                    Else
                        toEmailCC &= ";"
                    End If
                    toEmailCC &= recipient.Address.ToString
                Next

                Dim toEmailBCC As String = ""
                For Each recipient As MailAddress In Me._bccList
                    If toEmailBCC = "" Then
                        ' BCC needs a leading "&" only when a cc part comes before it.
                        toEmailBCC = If(toEmailCC = "", "bcc=", "&bcc=")
                    Else
                        toEmailBCC &= ";"
                    End If
                    toEmailBCC &= recipient.Address.ToString
                Next

                ' Parts are joined in a fixed order: To, CC, BCC, subject, body. Only the
                ' separators added above divide them.
                Dim argument As String = " /c ipm.note /m " & toEmailTo & toEmailCC & toEmailBCC & toSubject & bodySubject

                ' Only the first local file is passed with "/a". The earlier count check ensures
                ' there is never more than one.
                If localAttachmentsFiles.Count > 0 Then
                    argument &= " /a "
                    argument &= """" & localAttachmentsFiles(0) & """"
                End If

                ' Create Process
                Dim localOutlookProc As New Process
                ' Launches a new process from the executable file of the Outlook process found
                ' earlier (its first module), rather than relying on "outlook.exe" being on the
                ' path.
                localOutlookProc.StartInfo.FileName = String.Format("""{0}""", outlookProcess.Modules(0).FileName)
                localOutlookProc.StartInfo.Arguments = argument

                ' Start Outlook
                localOutlookProc.Start()
                ' Disposing the Process object releases only this handle; the Outlook instance it
                ' started keeps running.
                localOutlookProc.Dispose()

                Return New JobHelperResult()

            Catch ex As Exception

                Return New JobHelperResult("Unable to connect to Outlook for the current User: " & ex.Message)

            End Try

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Builds one MailMessage from the remote server row and this instance's state, and sends
        ''' it with a new SmtpClient. Every exception is returned as a failed result. The Finally
        ''' block always releases the message, its attachments and the client.
        ''' </summary>
        Private Function TrySend(Optional ByRef isBodyHtml As Boolean = True, Optional ByVal timeout As Integer? = Nothing) As JobHelperResult
            ' All settings come from row 0. Send has confirmed a single row only when it loaded
            ' the item itself.
            Dim hostName As String = Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.SERVERNAME)
            Dim isSecure As Boolean = Me._remoteServerCacheItem.Data.Rows(0).Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
            Dim port As Integer? = Me._remoteServerCacheItem.Data.Rows(0).Field(Of Integer?)(RemoteServer.Fields.PORT)
            Dim password As String = Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
            Dim emailSignature As String = Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.EMAILSIGNATURE)
            Dim remoteServerName As String = Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.DISPLAYNAME)
            Dim testEmailAddress As MailAddress = Nothing
            ' The USERNAME column is the From address and also the SMTP login name. DISPLAYNAME
            ' serves both as the sender's display name and as the server name shown in test
            ' notices.
            Dim username As New MailAddress(Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.USERNAME), Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.DISPLAYNAME))
            ' An empty or Nothing test address column means no redirection is configured.
            If Not String.IsNullOrEmpty(Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.TESTEMAILADDRESS)) Then
                testEmailAddress = New MailAddress(Me._remoteServerCacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.TESTEMAILADDRESS))
            End If

            ' Create the SMTP client
            Dim smtp As New SmtpClient(hostName)

            ' Create the mail message
            Dim msg As New MailMessage()
            Try

                ' Holds the test notice appended to the body. It stays empty unless the message is
                ' redirected to the test address.
                Dim testEmailInfo As String = ""
                ' Check for test email address
                If RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.Contains("_") AndAlso RENNONOR.UseLiveEmailRecipients AndAlso testEmailAddress Is Nothing Then
                    ' a test address is required for non-live databases
                    Return New JobHelperResult("A Test Email Address must be configured for a non-Live database")
                ElseIf Not RENNONOR.UseLiveEmailRecipients AndAlso testEmailAddress Is Nothing Then
                    ' a test address is required if live recipients are suppressed
                    Return New JobHelperResult("Live Email Recipients cannot be False if no Test Email Address has been configured")
                End If

                ' Set the subject
                msg.Subject = Me.Subject
                ' The caller's isBodyHtml choice controls both this flag and whether HTML wrappers
                ' are added to the body below.
                msg.IsBodyHtml = isBodyHtml
                ' A new MailAddress is built from the parsed username's parts rather than reusing
                ' that instance.
                msg.From = New MailAddress(username.Address, username.DisplayName)
                msg.BodyEncoding = Encoding.UTF8
                msg.SubjectEncoding = Encoding.UTF8

                ' Add any ReplyTo addresses
                For Each recipient As MailAddress In Me._replyToList
                    ' Reply-to addresses are added before routing, so they apply in both branches
                    ' below.
                    msg.ReplyToList.Add(recipient)
                Next

                ' Check email addresses and insert <p> record with details
                If testEmailAddress IsNot Nothing AndAlso Not Me.IsAlertEmail Then
                    ' show originally addressed recipients
                    Dim emailTo As String = ""
                    ' The original To, CC and BCC addresses are gathered only so the test notice
                    ' can list them. None of them is added to the message.
                    For Each recipient As MailAddress In Me._recipientList
                        If emailTo <> "" Then
                            emailTo &= ";"
                        End If
                        emailTo &= recipient.Address
                    Next
                    Dim emailCc As String = ""
                    For Each recipient As MailAddress In Me._ccList
                        If emailCc <> "" Then
                            emailCc &= ";"
                        End If
                        emailCc &= recipient.Address
                    Next
                    Dim emailBcc As String = ""
                    For Each recipient As MailAddress In Me._bccList
                        If emailBcc <> "" Then
                            emailBcc &= ";"
                        End If
                        emailBcc &= recipient.Address
                    Next

                    ' Test Warning
                    msg.To.Add(testEmailAddress)
                    ' In HTML mode the notice is wrapped in paragraph and font tags. In plain text
                    ' it is bare text with vbCrLf between the CC and BCC lines.
                    If isBodyHtml Then
                        testEmailInfo &= "<br><br><br>"
                    End If
                    If isBodyHtml Then
                        testEmailInfo &= "<p font-size: 8pt; font-family: Arial><font color=red>"
                    End If
                    testEmailInfo &= "A TEST EMAIL ADDRESS HAS BEEN CONFIGURED."
                    If isBodyHtml Then
                        testEmailInfo &= "</font></p>"
                    End If

                    If isBodyHtml Then
                        testEmailInfo &= "<p>"
                    End If
                    testEmailInfo &= $"Remote Server: {remoteServerName}"
                    If isBodyHtml Then
                        testEmailInfo &= "</p>"
                    End If

                    If isBodyHtml Then
                        testEmailInfo &= "<p>"
                    End If
                    testEmailInfo &= $"This email is addressed to: {emailTo}"
                    If emailCc <> "" Then
                        testEmailInfo &= $"{If(isBodyHtml, "<br/>", vbCrLf)}This email is addressed in cc to: {emailCc}"
                    End If
                    If emailBcc <> "" Then
                        testEmailInfo &= $"{If(isBodyHtml, "<br/>", vbCrLf)}This email is addressed in bcc to: {emailBcc}"
                    End If
                    If isBodyHtml Then
                        testEmailInfo &= "<p>"
                    End If
                    testEmailInfo &= $"This email has only been sent to: {testEmailAddress.Address}"
                    If isBodyHtml Then
                        testEmailInfo &= "</p>"
                    End If
                ElseIf RENNONOR.UseLiveEmailRecipients OrElse Me.IsAlertEmail Then

                    ' Add recipients
                    For Each recipient As MailAddress In Me._recipientList
                        ' This branch sends to the real recipients. It is reached when no test
                        ' address exists (the checks above ensure live recipients are then
                        ' enabled) or when the message is an alert.
                        msg.To.Add(recipient)
                    Next
                    For Each recipient As MailAddress In Me._ccList
                        msg.CC.Add(recipient)
                    Next
                    For Each recipient As MailAddress In Me._bccList
                        msg.Bcc.Add(recipient)
                    Next
                End If

                ' Set the message body
                msg.Body = ""
                ' The HTML body is wrapped in an Arial font tag that is closed after the
                ' signature.
                If isBodyHtml Then
                    msg.Body &= "<font face='Arial' size='2'>"
                    If Me.Body IsNot Nothing Then
                        ' The Body property itself is rewritten, so a retry in Send finds no
                        ' vbCrLf left and does not convert twice.
                        Me.Body = Me.Body.Replace(vbCrLf, "<br/>")
                    End If
                End If
                ' The test notice follows the caller's body and comes before the signature.
                msg.Body &= Me.Body & testEmailInfo
                ' A Nothing signature column adds nothing. IsHideFooter suppresses a configured
                ' one.
                If emailSignature IsNot Nothing And Not Me.IsHideFooter Then
                    msg.Body &= emailSignature
                End If
                If isBodyHtml Then
                    msg.Body &= "</font>"
                End If
                ' Sets a message with High Priority.
                If Me.IsHighPriority = True Then
                    msg.Priority = MailPriority.High
                End If
                ' Simple Attachments
                For Each email_attachment As EmailAttachment In Me.Attachments
                    ' A path-based attachment is read once and its bytes are kept in Content. A
                    ' retry then builds its MemoryStream from memory without reopening the file.
                    If email_attachment.Content Is Nothing Then
                        Dim fileBytes As Byte()
                        Dim br As New BinaryReader(File.OpenRead(email_attachment.FileName))
                        fileBytes = br.ReadBytes(CType(br.BaseStream.Length, Integer))
                        email_attachment.Content = fileBytes
                        br.Close()
                        br.Dispose()
                        br = Nothing
                    End If
                    ' Only the file name part of FileName is used as the attachment name, so local
                    ' folders are not shown to recipients.
                    msg.Attachments.Add(New Attachment(New MemoryStream(email_attachment.Content), Path.GetFileName(email_attachment.FileName)))
                Next

                For Each report_attachment In Me._reportAttachments
                    ' Report attachments reuse the stream held by EmailReportAttachment instead of
                    ' a new MemoryStream.
                    msg.Attachments.Add(New Attachment(report_attachment.MemoryStream, report_attachment.FileName))
                Next

                ' Set the value for the EnableSsl property
                smtp.EnableSsl = isSecure

                ' Clean any previous established connection (Mono's SmtpClient has no ServicePoint
                ' and opens a new connection for every message anyway)
                Try : smtp.ServicePoint.MaxIdleTime = 1 : Catch ex As NotImplementedException : End Try

                ' Set the value of the Port property
                smtp.Port = If(port, 25)

                ' If the server requires a logon then Credentials should be a NetworkCredential object that can be used to log on to the server.
                smtp.Credentials = New System.Net.NetworkCredential(username.Address, password)

                ' Without a timeout, SmtpClient keeps its own default.
                If timeout.HasValue Then
                    smtp.Timeout = timeout.Value
                End If

                ' Email Hour Glass
                If RENNONOR.ShowEmailHourGlass IsNot Nothing Then
                    ' The show callback runs only just before sending. The hide callback in
                    ' Finally runs on every exit from the Try, including the early returns above.
                    RENNONOR.ShowEmailHourGlass.Invoke()
                End If

                ' Send the mail message
                smtp.Send(msg)

                ' return empty result
                Return New JobHelperResult()

            Catch ex As Exception
                ' The error names the email's subject and adds the inner exception's message when
                ' there is one.
                Return New JobHelperResult($"An error occurred sending the email '{Me.Subject}':{vbCrLf}{vbCrLf}{ex.Message}{If(ex.InnerException IsNot Nothing, $"{vbCrLf}Inner Exception: {ex.InnerException.Message}", "")}")
            Finally
                ' End Hour Glass
                If RENNONOR.HideEmailHourGlass IsNot Nothing Then
                    ' Runs whether sending succeeded, failed or returned early, so the indicator
                    ' shown above is hidden again.
                    RENNONOR.HideEmailHourGlass.Invoke()
                End If

                ' Dispose the various objects
                If msg IsNot Nothing Then
                    If msg.Attachments IsNot Nothing Then
                        ' The count is fixed when the loop starts, and each pass disposes and
                        ' removes the item at index 0. With three attachments, all three are
                        ' disposed in order and the collection ends empty.
                        For i = 0 To msg.Attachments.Count - 1
                            msg.Attachments(0).Dispose()
                            msg.Attachments.RemoveAt(0)
                        Next
                    End If
                    msg.Attachments.Dispose()
                    msg.Dispose()
                End If
                ' A new client is created for each attempt, so disposing it here never affects a
                ' later retry.
                smtp.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the first process named OUTLOOK in any letter case in the given session, or
        ''' Nothing if there is none.
        ''' </summary>
        Private Function GetOutlookProcess(ByVal sessionId As Integer) As Process
            Return Process.GetProcesses.FirstOrDefault(Function(pp) pp.ProcessName.ToUpper() = "OUTLOOK" AndAlso pp.SessionId = sessionId)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Describes a regular email attachment by name and content
    ''' </summary>
    Public Class EmailAttachment
        ''' <summary>
        ''' For path-based attachments this holds the file path. For in-memory ones it is just the
        ''' attachment name.
        ''' </summary>
        Public Property FileName As String
        ''' <summary>
        ''' Nothing marks a path-based attachment whose bytes have not been read yet. Once the bytes
        ''' are read, they are stored here.
        ''' </summary>
        Public Property Content As Byte()
    End Class

End Namespace
