' Collects the outcome of one job run and renders it as a plain-text or HTML report. The
' constructors stamp the start time, and when given a JobExecution they copy the server, database
' and requesting user from its schedule row. The job then fills the public properties and sets
' Result, whose setter stamps the end time, looks up the status name and computes ExecutionTime.
' ResultText and HtmlResultText read that shared state in the same section order, and both trim
' CRLF pairs from each message through CleanMessage. Result should be set before either report is
' built, or the end time, duration and status name stay unset.
Imports ZALRONOR.Common.DAL
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Global.ZALRONOR.Common.Jobs.Models
Public Class JobExecutionResult

#Region "Properties & Private Variables"

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, which is why both reports read
    ''' EventTypeID and IsLocal through ?.
    ''' </summary>
    Private ReadOnly _jobExecution As JobExecution
    ''' <summary>
    ''' Tick count at construction; ExecutionTime is measured from this, not from _startDateTime,
    ''' which comes from a separate clock read.
    ''' </summary>
    Private ReadOnly _startTicks As Long
    Private ReadOnly _startDateTime As Date
    ''' <summary>
    ''' Written only by the Result setter, so it holds the default Date value until Result is first
    ''' assigned.
    ''' </summary>
    Private _endDateTime As Date
    Private _eventStatus As EventStatus
    ''' <summary>
    ''' Display name for _eventStatus, filled in the Result setter and read by both reports without
    ''' a further lookup.
    ''' </summary>
    Private _eventStatusName As String
    Private _jobErrorMessage As String

    Public Property IsCriticalError As Boolean
    Public Property HasNotificationEmailFailure As Boolean
    Public Property ExecutionTime As TimeSpan
    Public Property Database As String
    Public Property Server As String
    Public Property JobName As String
    Public Property Information As String

    Public Property JobSummary As String
    Public Property HasErrors As Boolean
    Public Property HasWarnings As Boolean
    Public Property WarningSummary As String
    Public Property ErrorLog As String

    Public Property SaveEventLogError As String
    Public Property SaveErrorLogError As String
    Public Property CompleteEventLogError As String
    Public Property SendCompletionEmailError As String

    Public Property VersionNumber As String
    Public Property ScheduleDateTime As Date?
    Public Property SchedulerServerName As String
    Public Property ScheduleName As String
    Public Property RequestedByUserDisplayName As String

    Public Property EventLogID As Integer?

    Public ReadOnly Property IsCompletedWithWarnings As Boolean
        Get
            Return Result = EventStatus.CompletedWithWarnings
        End Get
    End Property

    Public ReadOnly Property IsCancelled As Boolean
        Get
            Return Result = EventStatus.Cancelled
        End Get
    End Property

    Public ReadOnly Property IsCompletedWithErrors As Boolean
        Get
            Return Result = EventStatus.CompletedWithErrors
        End Get
    End Property

    Public ReadOnly Property IsAbortedWithCriticalError As Boolean
        Get
            Return Result = EventStatus.AbortedWithCriticalError
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored message with every leading and trailing CRLF pair removed, and Nothing
    ''' passes through unchanged; this is the same trimming as CleanMessage with a null guard added.
    ''' </summary>
    Public Property JobErrorMessage As String
        Get
            Dim cleanMessage As String = _jobErrorMessage
            If cleanMessage IsNot Nothing Then
                ' Trim off proceeding and following CRLFs
                Do While cleanMessage.StartsWith(vbCrLf)
                    cleanMessage = cleanMessage.Substring(2, cleanMessage.Length - 2)
                Loop

                Do While cleanMessage.EndsWith(vbCrLf)
                    cleanMessage = cleanMessage.Substring(0, cleanMessage.Length - 2)
                Loop
            End If

            Return cleanMessage
        End Get
        Set(value As String)
            _jobErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the status is the completion step: each assignment restamps the end time and
    ''' duration, so the last assignment wins.
    ''' </summary>
    Public Property Result As EventStatus
        Get
            Return _eventStatus
        End Get
        Set(value As EventStatus)
            _eventStatus = value

            ' Set _endDateTime and _executionTime when _Result is set so the time doesn't increment before
            _endDateTime = RENNONOR.LocalDateTime
            ' Takes the name column from the first row of the status lookup; when SafeRows returns
            ' Nothing the ?. leaves the name Nothing and the reports print an empty status.
            _eventStatusName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.EventStatus.Get(value, False).Data, 0)?.Field(Of String)(DAL.Silos.EventStatus.Fields.EVENTSTATUSNAME)
            ' Duration is the current ticks minus the start ticks; because the clock is read again
            ' here, it can differ slightly from _endDateTime minus _startDateTime.
            ExecutionTime = TimeSpan.FromTicks(RENNONOR.LocalDateTime.Ticks - _startTicks)
        End Set
    End Property

    Public ReadOnly Property EventStatusName As String
        Get
            Return _eventStatusName
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Used without a JobExecution: Server, Database and the user stay empty unless set later, and
    ''' _jobExecution stays Nothing.
    ''' </summary>
    Public Sub New()
        _startTicks = RENNONOR.LocalDateTime.Ticks
        _startDateTime = RENNONOR.LocalDateTime
        VersionNumber = VersionHelper.GetVersionNumberAsString
    End Sub

    ''' <summary>
    ''' jobExecution must not be Nothing, since its schedule row is read at once; the three columns
    ''' are copied as strings and may themselves be Nothing.
    ''' </summary>
    Public Sub New(jobExecution As JobExecution)
        _jobExecution = jobExecution
        _startTicks = RENNONOR.LocalDateTime.Ticks
        _startDateTime = RENNONOR.LocalDateTime
        Server = jobExecution.DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.TOSERVERNAME)
        Database = jobExecution.DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.TODATABASENAME)
        RequestedByUserDisplayName = jobExecution.DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.REQUESTEDBYUSERDISPLAYNAME)
        VersionNumber = VersionHelper.GetVersionNumberAsString
    End Sub

    ''' <summary>
    ''' Builds the plain-text report: header lines first, then either the job summary or the error
    ''' and warning sections, then the event log, the closing status line and any save, completion
    ''' or email errors.
    ''' </summary>
    Public Function ResultText() As String
        Dim sb As New System.Text.StringBuilder

        sb.AppendLine(String.Format("Status: {0}", _eventStatusName))
        sb.AppendLine(String.Format("Start Date/Time: {0}", _startDateTime))
        sb.AppendLine(String.Format("End Date/Time: {0}", _endDateTime))

        ' Example: an ExecutionTime of 65 seconds passes the test and prints as 00:01:05 through
        ' the escaped-colon TimeSpan format.
        If ExecutionTime.Duration.TotalSeconds > 0 Then
            sb.AppendLine(String.Format("Duration: {0:hh\:mm\:ss}", ExecutionTime))
        Else
            sb.AppendLine(String.Format("Duration: {0} ms", ExecutionTime.Milliseconds))
        End If
        sb.AppendLine(String.Format("Event Type: {0}", _jobExecution?.EventTypeID))

        ' The nullable IsLocal counts as False when _jobExecution is Nothing, so such results are
        ' labelled Scheduler; the HTML report decides this from SchedulerServerName instead.
        sb.AppendLine(String.Format("{0} Version: {1}", If(_jobExecution?.IsLocal, "App", "Scheduler"), VersionNumber))

        If ScheduleDateTime.HasValue Then sb.AppendLine(String.Format("Schedule Date/Time: {0}", ScheduleDateTime))
        If Not String.IsNullOrEmpty(SchedulerServerName) Then sb.AppendLine(String.Format("Scheduler Server: {0}", SchedulerServerName))
        If Not String.IsNullOrEmpty(ScheduleName) Then sb.AppendLine(String.Format("Schedule: {0}", ScheduleName))

        ' A database named "." after trimming hides both the database and the server lines, as
        ' does an empty name; the server is never shown on its own.
        If Not String.IsNullOrEmpty(Database) AndAlso Not Database.Trim = "." Then
            sb.AppendLine(String.Format("Database Server: {0}", Server))
            sb.AppendLine(String.Format("Database: {0}", Database))
        End If

        If Not String.IsNullOrEmpty(RequestedByUserDisplayName) Then sb.AppendLine(String.Format("User: {0}", RequestedByUserDisplayName))

        ' A non-empty JobSummary replaces the Errors and Warnings sections entirely;
        ' JobErrorMessage and WarningSummary appear only when there is no summary.
        If Not String.IsNullOrEmpty(JobSummary) Then
            Dim jobSummaryMessage As String = CleanMessage(JobSummary)
            ' Appends the email error text up to a colon position found in the untrimmed string;
            ' the message is expected to contain a colon, since IndexOf returns -1 otherwise and
            ' Substring then throws.
            If Not String.IsNullOrWhiteSpace(SendCompletionEmailError) Then jobSummaryMessage &= vbCrLf & vbCrLf & CleanMessage(SendCompletionEmailError).Substring(0, SendCompletionEmailError.IndexOf(":"))
            sb.AppendLine()
            sb.AppendLine("Job Summary:")
            sb.AppendLine()
            sb.AppendLine(jobSummaryMessage)
        Else
            If Not String.IsNullOrEmpty(JobErrorMessage) Then
                sb.AppendLine()
                sb.AppendLine("Errors:")
                sb.AppendLine()
                sb.AppendLine(CleanMessage(JobErrorMessage))
            End If

            If Not String.IsNullOrEmpty(WarningSummary) Then
                sb.AppendLine()
                sb.AppendLine("Warnings:")
                sb.AppendLine()
                sb.AppendLine(CleanMessage(WarningSummary))
            End If
        End If

        If Not String.IsNullOrEmpty(Information) Then
            sb.AppendLine()
            sb.AppendLine("Job Event Log:")
            sb.AppendLine()
            sb.AppendLine(CleanMessage(Information))
        End If

        ' Relies on the numeric order of EventStatus: only statuses declared after
        ' CompletedWithWarnings add a closing "Job <status name>" line.
        If Result > EventStatus.CompletedWithWarnings Then
            sb.AppendLine()
            sb.AppendLine($"Job {EventStatusName}")
        End If

        ' The four error properties are tested against Nothing, not emptiness, so an empty string
        ' still produces a bare "ERROR: " line.
        If SaveEventLogError IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine($"ERROR: {CleanMessage(SaveEventLogError)}")
        End If

        If SaveErrorLogError IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine($"ERROR: {CleanMessage(SaveErrorLogError)}")
        End If

        If CompleteEventLogError IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine($"ERROR: {CleanMessage(CompleteEventLogError)}")
        End If

        If SendCompletionEmailError IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine($"ERROR: {CleanMessage(SendCompletionEmailError)}")
        End If

        ' Bold tags are removed from the whole assembled text, including any carried inside the
        ' summary, log or error messages.
        sb = sb.Replace("<b>", "")
        sb = sb.Replace("</b>", "")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds the HTML version with the same sections and order as ResultText, turning each CRLF
    ''' inside a message into a line break tag and wrapping message blocks in 10pt Arial paragraphs.
    ''' </summary>
    Public Function HtmlResultText() As String
        Dim statusName As String = _eventStatusName

        Dim sb As New System.Text.StringBuilder

        sb.Append("<p style=""font-size : 10pt; font-family : Arial"">")
        sb.Append($"<b>Status: {statusName}</b><br>")
        sb.Append($"<b>Start Date/Time:</b> {_startDateTime}<br>")

        sb.Append($"<b>End Date/Time:</b> {_endDateTime}<br>")

        If ExecutionTime.Duration.TotalSeconds > 0 Then
            sb.Append($"<b>Duration:</b> {ExecutionTime:hh\:mm\:ss}<br/>")
        Else
            sb.Append($"<b>Duration:</b> {ExecutionTime.Milliseconds} ms<br/>")
        End If
        sb.Append($"<b>{If(String.IsNullOrEmpty(SchedulerServerName), "App", "Scheduler")} Version:</b> {VersionNumber}<br>")

        sb.Append($"<b>Event Type:</b> {_jobExecution?.EventTypeID}<br>")

        If ScheduleDateTime.HasValue Then sb.Append($"<b>Schedule Date/Time:</b> {ScheduleDateTime}<br>")
        If Not String.IsNullOrEmpty(SchedulerServerName) Then sb.Append($"<b>Scheduler Server:</b> {SchedulerServerName}<br>")
        If Not String.IsNullOrEmpty(ScheduleName) Then sb.Append($"<b>Schedule:</b> {ScheduleName}<br>")
        If Not String.IsNullOrEmpty(Database) AndAlso Not Database.Trim = "." Then
            sb.Append($"<b>Database Server:</b> {Server}<br>")
            sb.Append($"<b>Database:</b> {Database}<br>")
        End If
        If Not String.IsNullOrEmpty(RequestedByUserDisplayName) Then sb.Append($"<b>User:</b> {RequestedByUserDisplayName}<br>")
        sb.Append("</p>")

        If Not String.IsNullOrEmpty(JobSummary) Then
            Dim jobSummaryMessage As String = CleanMessage(JobSummary)
            If Not String.IsNullOrWhiteSpace(SendCompletionEmailError) Then
                Dim emailErrorMessage As String = CleanMessage(SendCompletionEmailError)
                ' Unlike the text report, the colon is searched for in the trimmed message, and a
                ' single CRLF separates the cut text from the summary.
                jobSummaryMessage &= vbCrLf & emailErrorMessage.Substring(0, emailErrorMessage.IndexOf(":"))
            End If
            sb.Append("<b>Job Summary:</b><br>")
            sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">{jobSummaryMessage.Replace(vbCrLf, "<br />")}</p>")
        Else
            If Not String.IsNullOrEmpty(JobErrorMessage) Then
                sb.Append($"<b>Errors:</b><br>")
                sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">{CleanMessage(JobErrorMessage).Replace(vbCrLf, "<br />")}</p>")
            End If

            If Not String.IsNullOrEmpty(WarningSummary) Then
                sb.Append($"<b>Warnings:</b><br>")
                sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">{CleanMessage(WarningSummary).Replace(vbCrLf, "<br />")}</p>")
            End If
        End If

        If Not String.IsNullOrEmpty(Information) Then
            sb.Append("<b>Job Event Log:</b><br>")
            sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">{CleanMessage(Information).Replace(vbCrLf, "<br />")}</p>")
        End If

        sb.Append("</p>")

        If Result > EventStatus.CompletedWithWarnings Then sb.AppendLine($"<b>Job {EventStatusName}</b><br>")

        If SaveEventLogError IsNot Nothing Then sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">ERROR: {CleanMessage(SaveEventLogError).Replace(vbCrLf, "<br />")}</p>")
        If SaveErrorLogError IsNot Nothing Then sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">ERROR: {CleanMessage(SaveErrorLogError).Replace(vbCrLf, "<br />")}</p>")
        If CompleteEventLogError IsNot Nothing Then sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">ERROR: {CleanMessage(CompleteEventLogError).Replace(vbCrLf, "<br />")}</p>")
        If SendCompletionEmailError IsNot Nothing Then sb.Append($"<p style=""font-size : 10pt; font-family : Arial"">ERROR: {CleanMessage(SendCompletionEmailError).Replace(vbCrLf, "<br />")}</p>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Shared trimmer for both reports: it strips CRLF pairs from both ends and leaves inner line
    ''' breaks for the HTML report to convert. The argument must not be Nothing, and every caller
    ''' checks for Nothing or emptiness first.
    ''' </summary>
    Private Function CleanMessage(message As String) As String
        ' Trim off proceeding and following CRLFs
        Do While message.StartsWith(vbCrLf)
            message = message.Substring(2, message.Length - 2)
        Loop

        Do While message.EndsWith(vbCrLf)
            message = message.Substring(0, message.Length - 2)
        Loop

        Return message
    End Function

End Class
End Namespace
