' Carries the identity and schedule context of one job run and finishes it. The full constructor
' copies schedule details and job IDs from the schedule data row, SaveEventLog opens an event log
' entry and keeps its ID, and CompleteJob closes the run. CompleteJob stamps naming details onto
' the shared JobExecutionResult, sends alert or requester emails according to the row's flags and
' the outcome, saves an error log for failed runs, and completes the event log when an ID exists.
' Failures reported through ProcResult in these steps are stored as text on JobExecutionResult.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Jobs
    Public Class JobExecution

        Private ReadOnly _eventTypeID As EventType
        Private ReadOnly _scheduleID As Integer?
        ''' <summary>
        ''' Nothing when the ID-only constructor is used; CompleteJob reads it with null-conditional
        ''' access so that case still completes.
        ''' </summary>
        Private ReadOnly _dbScheduleJobDataRow As DataRow
        Private ReadOnly _jobID As Integer?
        Private ReadOnly _jobDefID As Integer?
        Private ReadOnly _jobName As String
        Private ReadOnly _scheduleDateTime As DateTime?
        Private ReadOnly _schedulerID As Integer?
        Private ReadOnly _schedulerServerName As String
        Private ReadOnly _scheduleName As String
        ''' <summary>
        ''' Filled by SaveEventLog; CompleteJob completes the event log only when it has a value.
        ''' </summary>
        Private _eventLogID As Integer?
        Private _remoteServerCacheItem As CacheItem
        ''' <summary>
        ''' Set by CompleteJob, and takes precedence over the row's job name in JobName.
        ''' </summary>
        Private _customJobName As String

        ''' <summary>
        ''' Shared result that CompleteJob updates with names, email errors and extra error text
        ''' before completing the event log.
        ''' </summary>
        Public Property JobExecutionResult As New JobExecutionResult

        Public ReadOnly Property EventTypeID As EventType
            Get
                Return _eventTypeID
            End Get
        End Property

        Friend ReadOnly Property IsSchedule As Boolean
            Get
                Return _eventTypeID = EventType.Schedule
            End Get
        End Property

        Friend ReadOnly Property IsLocal As Boolean
            Get
                Return _eventTypeID = EventType.Local
            End Get
        End Property

        Public ReadOnly Property JobID As Integer?
            Get
                Return _jobID
            End Get
        End Property

        Public ReadOnly Property DBScheduleJobDataRow As DataRow
            Get
                Return _dbScheduleJobDataRow
            End Get
        End Property

        Public ReadOnly Property EventLogID As Integer?
            Get
                Return _eventLogID
            End Get
        End Property

        ''' <summary>
        ''' Falls back in order: custom name, row name, then a placeholder from JobDefID or JobID;
        ''' for JobDefID 12 with no name it returns "Invalid JobDefID 12".
        ''' </summary>
        Public ReadOnly Property JobName As String
            Get
                ' first check if a custom job name has been set (used if a job itself selects the job name)
                If _customJobName IsNot Nothing Then
                    Return _customJobName
                End If

                If (_jobName IsNot Nothing) Then
                    Return _jobName
                End If

                If (_jobDefID.HasValue) Then
                    Return String.Format("Invalid JobDefID {0}", _jobDefID)
                ElseIf (_jobID.HasValue) Then
                    Return String.Format("Invalid JobID {0}", _jobID)
                End If

                Return Nothing
            End Get
        End Property

        ' used only to prepare test task locally and execute as an ad hoc task from EventLog page
        Public Sub New(Optional jobID As Integer? = Nothing, Optional jobDefID As Integer? = Nothing)
            ' Only the IDs are set; the data row stays Nothing and EventTypeID keeps its default
            ' enum value.
            _jobID = jobID
            _jobDefID = jobDefID
        End Sub

        Public Sub New(eventTypeID As EventType, scheduleID As Integer?, dbScheduleJobDataRow As DataRow, Optional scheduleDateTime As DateTime? = Nothing, Optional schedulerServerName As String = Nothing, Optional scheduleName As String = Nothing, Optional schedulerID As Integer? = Nothing)
            _eventTypeID = eventTypeID
            _scheduleID = scheduleID
            _dbScheduleJobDataRow = dbScheduleJobDataRow
            _scheduleDateTime = scheduleDateTime
            _schedulerServerName = schedulerServerName
            _scheduleName = scheduleName
            _schedulerID = schedulerID

            ' Job IDs and name are read from the row, so this constructor needs a row; nullable
            ' fields allow the IDs to be missing.
            _jobID = _dbScheduleJobDataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBID)
            _jobDefID = _dbScheduleJobDataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBDEFID)
            _jobName = _dbScheduleJobDataRow.Field(Of String)(Silos.DBScheduleJob.Fields.JOBNAME)
        End Sub

        Friend Function SaveEventLog() As Boolean
            ' Creates the event log row from the admin name, job ID, schedule details and
            ' connection user name.
            Dim result As ProcResult = RENNONOR.DataLayer.EventLog.Save(Nothing, _dbScheduleJobDataRow.Field(Of String)(Silos.DBScheduleJob.Fields.ADMINNAME), _dbScheduleJobDataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBID), _scheduleDateTime, _scheduleID, _schedulerID, RENNONOR.DataLayer.DBConnection.AppDbCredentials.UserName, CInt(_eventTypeID))
            ' Stored before the success check, so the ID is whatever ReturnValue holds whether or
            ' not the save succeeded.
            _eventLogID = result.ReturnValue
            If Not result.Success Then JobExecutionResult.SaveEventLogError = result.ExtendedErrorMessage
            Return result.Success
        End Function

        Friend Sub CompleteJob(remoteServerCacheItem As CacheItem, customJobName As String)
            _remoteServerCacheItem = remoteServerCacheItem
            _customJobName = customJobName

            ' With no data row both flags fall back to False and the addresses are Nothing, so no
            ' email is sent unless the run was cancelled.
            Dim notifiyUserEmail As Boolean = If(_dbScheduleJobDataRow?.Field(Of Boolean)(Silos.DBScheduleJob.Fields.ISNOTIFYUSEREMAIL), False)
            Dim notifiyAlertEmail As Boolean = If(_dbScheduleJobDataRow?.Field(Of Boolean)(Silos.DBScheduleJob.Fields.ISNOTIFYALERTEMAIL), False)
            Dim requestedByEmailAddress As String = _dbScheduleJobDataRow?.Field(Of String)(Silos.DBScheduleJob.Fields.REQUESTEDBYEMAILADDRESS)
            Dim requestedByUserDisplayName As String = _dbScheduleJobDataRow?.Field(Of String)(Silos.DBScheduleJob.Fields.REQUESTEDBYUSERDISPLAYNAME)
            JobExecutionResult.JobName = JobName
            JobExecutionResult.ScheduleDateTime = _scheduleDateTime
            JobExecutionResult.SchedulerServerName = _schedulerServerName
            JobExecutionResult.ScheduleName = _scheduleName

            ' A cancelled run always alerts, even with the alert flag off; errors, critical aborts
            ' and warnings alert only when the flag is on.
            Dim sendNotifyAlert As Boolean = (notifiyAlertEmail AndAlso (JobExecutionResult.IsCompletedWithErrors OrElse JobExecutionResult.IsAbortedWithCriticalError OrElse JobExecutionResult.IsCompletedWithWarnings)) OrElse JobExecutionResult.IsCancelled
            ' The requester is emailed for any outcome, provided the flag is set and an address
            ' exists.
            Dim sendNotifyUser As Boolean = notifiyUserEmail AndAlso requestedByEmailAddress IsNot Nothing

            If (sendNotifyAlert OrElse sendNotifyUser) Then
                ' Both recipients share one message, and its priority is high only for errors or
                ' critical aborts.
                Dim notify = New EmailHelper(Nothing, _remoteServerCacheItem) With {
                    .IsHideFooter = True,
                    .IsHighPriority = JobExecutionResult.IsCompletedWithErrors OrElse JobExecutionResult.IsAbortedWithCriticalError,
                    .Subject = $"{JobExecutionResult.EventStatusName} - {JobName}",
                    .Body = JobExecutionResult.HtmlResultText()
                }

                If sendNotifyAlert Then
                    notify.AddRecipient(RENNONOR.AlertEmailAddress, Nothing)
                End If

                If sendNotifyUser Then
                    notify.AddRecipient(requestedByEmailAddress, requestedByUserDisplayName)
                End If

                ' Only a critical error from sending changes the job result; other outcomes leave
                ' it unchanged.
                Dim emailResult = notify.Send(True, Nothing, 2)

                If emailResult.IsCriticalError Then
                    JobExecutionResult.HasNotificationEmailFailure = True
                    JobExecutionResult.SendCompletionEmailError = $"Failed to send event log notification email: {emailResult.CriticalErrorMessage}"

                    ' A blank-line separator is added only in error states, where JobErrorMessage
                    ' already holds the error summary.
                    If JobExecutionResult.IsCompletedWithErrors OrElse JobExecutionResult.IsAbortedWithCriticalError Then
                        _JobExecutionResult.JobErrorMessage += ControlChars.NewLine & ControlChars.NewLine
                    End If

                    JobExecutionResult.JobErrorMessage += "Failed to send event log notification email"
                End If
            End If

            ' Only runs with errors or a critical abort write an error log; warnings alone do not.
            If (JobExecutionResult.IsCompletedWithErrors OrElse JobExecutionResult.IsAbortedWithCriticalError) Then
                SaveErrorLog()
            End If

            ' complete the event log
            If _eventLogID.HasValue Then
                ' Runs last so the completion includes the email-failure flag and any text
                ' appended above.
                CompleteEventLog()
            End If
        End Sub

        Private Sub CompleteEventLog()
            ' Passes the numeric status, critical flag, final result text and email-failure flag
            ' to EventLog_Complete.
            Dim result As ProcResult = RENNONOR.DataLayer.EventLog_Complete.Execute(_eventLogID, CInt(JobExecutionResult.Result), JobExecutionResult.IsCriticalError, JobExecutionResult.ResultText(), JobExecutionResult.HasNotificationEmailFailure)
            If Not result.Success Then JobExecutionResult.CompleteEventLogError = result.ExtendedErrorMessage
        End Sub

        Private Sub SaveErrorLog()
            ' Logged under the row's job name field rather than the custom name, with execution
            ' time converted to whole milliseconds.
            Dim result As ProcResult = RENNONOR.DataLayer.ErrorLog.Save(Nothing, Nothing, JobExecutionResult.ErrorLog, ErrorType.JobException, _jobName, CInt(JobExecutionResult.ExecutionTime.TotalMilliseconds), Nothing, Nothing)
            If Not result.Success Then JobExecutionResult.SaveErrorLogError = result.ExtendedErrorMessage
        End Sub

    End Class
End Namespace
