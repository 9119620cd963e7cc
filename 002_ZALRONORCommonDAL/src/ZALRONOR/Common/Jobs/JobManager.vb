' Runs one scheduled database job from start to finish. It finds the DBScheduleJob row by job ID
' or definition ID and checks that the main email remote server record exists. It then writes an
' event log and picks a BaseJob subclass from the row's operation subtype, and for ExecProc and
' Custom rows also from its JOBID. A failed lookup, an unknown job or an exception inside the
' dispatch is recorded as AbortedWithCriticalError on the JobExecutionResult rather than thrown.
' CompleteJob then runs with the remote server item, and the result is returned.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Jobs
''' <summary>
''' This Shared class is used to execute a scheduled job.
''' </summary>
Public Class JobManager
    ''' <summary>
    ''' Runs a Job based on the JobID, or the JobDefID
    ''' </summary>
    ''' <param name="jobID">This ID will be passed if called from the RENNONOR</param>
    ''' <param name="jobDefID">This ID will be passed if called from a scheduler</param>
    ''' <param name="scheduleID">This ID will be null if an immediate or local execution is requested by the user</param>
    ''' <param name="schedulerServerName">The name of the server that called the scheduled Job</param>
    ''' <param name="scheduleName">The name of the Schedule that is requesting the Job</param>
    ''' <param name="parameterText">Used for passing parameters (if required) for all types of call</param>
    ''' <param name="localUserID">This param will be set when a local execution is requested by the user</param>
    Public Shared Function Execute(Optional jobID? As Integer = Nothing,
                                   Optional jobDefID? As Integer = Nothing,
                                   Optional scheduleID? As Integer = Nothing,
                                   Optional schedulerID? As Integer = Nothing,
                                   Optional scheduleDateTime? As DateTime = Nothing,
                                   Optional schedulerServerName As String = Nothing,
                                   Optional scheduleName As String = Nothing,
                                   Optional parameterText As String = Nothing,
                                   Optional localUserID? As Integer = Nothing) As JobExecutionResult

        Dim job As BaseJob = Nothing
        Dim scheduleJobCacheItem As CacheItem
        ' This first instance only carries the result for the early abort branches. Once the
        ' schedule row is found, it is replaced by one built from that row.
        Dim jobExecution As New JobExecution(jobID, jobDefID)

        ' jobID takes precedence. jobDefID is the lookup key only when jobID is absent, and the
        ' same Get is called with the key in a different argument position.
        If (Not jobID.HasValue) Then
            scheduleJobCacheItem = RENNONOR.DataLayer.DBScheduleJob.Get(False, jobDefID, Nothing, Nothing)
        Else
            scheduleJobCacheItem = RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing)
        End If

        ' The remote server record is fetched before the schedule row is checked, because it is
        ' passed to CompleteJob at the end, including on the abort paths.
        Dim _remoteServerCacheItem As CacheItem = RENNONOR.DataLayer.RemoteServer.Get(Enums.RemoteServer.MainEmail, Nothing)

        ' Checks run in a fixed order, so only the first failure is reported. For example, a
        ' failed remote server lookup hides a failed schedule job lookup.
        If (Not _remoteServerCacheItem.Success) Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            jobExecution.JobExecutionResult.JobErrorMessage = _remoteServerCacheItem.ExtendedErrorMessage
        ElseIf (Not _remoteServerCacheItem.IsSingleRow) Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            jobExecution.JobExecutionResult.JobErrorMessage = $"Failed to find the Remote Server record"
        ElseIf (Not scheduleJobCacheItem.Success) Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            jobExecution.JobExecutionResult.JobErrorMessage = scheduleJobCacheItem.ExtendedErrorMessage
        ElseIf (Not scheduleJobCacheItem.IsSingleRow) Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            jobExecution.JobExecutionResult.JobErrorMessage = $"Failed to find the DBScheduleJob record for {If(jobDefID.HasValue, $"JobDefID = {jobDefID}", $"JobID = {jobID}")}, please deploy {RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper} Schedules"
        Else
            ' The overrides are written into the fetched row before JobExecution is built from it,
            ' so the job sees the caller's user and parameter text instead of the stored values.
            Dim dataRow = scheduleJobCacheItem.Data.Rows(0)

            'Set properties that may override the database values
            If (localUserID.HasValue) Then dataRow.SetField(Of Integer?)(Silos.DBScheduleJob.Fields.REQUESTEDBYUID, localUserID)
            ' Any non-Nothing text replaces the stored PARAMETERTEXT, so a caller can only leave
            ' it untouched by passing Nothing.
            If (Not parameterText Is Nothing) Then dataRow.SetField(Of String)(Silos.DBScheduleJob.Fields.PARAMETERTEXT, parameterText)

            Dim isImmediate As Boolean = dataRow.Field(Of Boolean)(Silos.DBScheduleJob.Fields.ISIMMEDIATE)
            Dim eventType As EventType

            ' Precedence is schedule, then the row's ISIMMEDIATE flag, then a local user, then
            ' Flagged. For example, no scheduleID, ISIMMEDIATE true and localUserID 5 gives
            ' Immediate, even though REQUESTEDBYUID was set to 5.
            If (scheduleID.HasValue) Then
                eventType = EventType.Schedule
            ElseIf (isImmediate) Then
                eventType = EventType.Immediate
            ElseIf (localUserID.HasValue) Then
                eventType = EventType.Local
            Else
                eventType = EventType.Flagged
            End If

            ' The event type and scheduler details chosen above are bound into a new JobExecution,
            ' which the job object later receives.
            jobExecution = New JobExecution(eventType, scheduleID, dataRow, scheduleDateTime, schedulerServerName, scheduleName, schedulerID)

            ' If the event log record can't be saved, no job object is created. job stays Nothing,
            ' so TryExecute and ClearAppDbService are skipped and CompleteJob gets no custom job
            ' name.
            If (Not jobExecution.SaveEventLog()) Then
                jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                jobExecution.JobExecutionResult.JobErrorMessage = $"Unable to create Event Log record for JobID = {dataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBID)}"
            Else
                Try
                    Try
                        ' Each unrecognised subtype or JOBID sets an abort result and leaves job
                        ' as Nothing, which skips TryExecute below.
                        Select Case dataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.OPERATIONSUBTYPEID) 'Find and execute the correct job
                            Case OperationSubType.BackupDatabase
                                job = New Jobs.BakBackup(jobExecution)

                            Case OperationSubType.ManageBackups
                                job = New Jobs.ManageBackups(jobExecution)

                            Case OperationSubType.BackupToBlob
                                job = New Jobs.BackupToBlob(jobExecution)

                            Case OperationSubType.ManageBlobBackups
                                job = New Jobs.ManageBlobBackups(jobExecution)

                            Case OperationSubType.SecurityRefresh
                                job = New Jobs.SecurityRefresh(jobExecution)

                            Case OperationSubType.ExecProc
                                ' ExecProc rows are dispatched by JOBID rather than by a class
                                ' stored in the row. Several IDs map to the same class (389 and
                                ' 1711 both create RefreshIndexes), so each new ID needs its own
                                ' Case.
                                Select Case dataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBID)
                                    Case 389
                                        job = New Jobs.RefreshIndexes(jobExecution)

                                    Case 1672
                                        job = New Address_DeleteOrphans(jobExecution)

                                    Case 1673
                                        job = New StockAllocation_StockRequired(jobExecution)

                                    Case 846
                                        job = New ErrorLog_Retry(jobExecution)

                                    Case 1668
                                        job = New DBUser_DeleteUnverified(jobExecution)

                                    Case 1669
                                        job = New ErrorLog_Overnight(jobExecution)

                                    Case 1670
                                        job = New EventLog_Overnight(jobExecution)

                                    Case 1671
                                        job = New LoginSession_Overnight(jobExecution)

                                    Case 1711
                                        job = New Jobs.RefreshIndexes(jobExecution)

                                    Case 1877
                                        job = New Address_DeleteOrphans(jobExecution)

                                    Case 1878
                                        job = New StockAllocation_StockRequired(jobExecution)

                                    Case 1714
                                        job = New ErrorLog_Retry(jobExecution)

                                    Case 1873
                                        job = New DBUser_DeleteUnverified(jobExecution)

                                    Case 1874
                                        job = New ErrorLog_Overnight(jobExecution)

                                    Case 1875
                                        job = New EventLog_Overnight(jobExecution)

                                    Case 1876
                                        job = New LoginSession_Overnight(jobExecution)

                                    Case 1879
                                        job = New Overnight(jobExecution)

                                    Case 1880
                                        job = New DBUser_DeleteIsNotVerified(jobExecution)

                                    Case 1881
                                        job = New Movement_PopulateCurrentStock(jobExecution)

                                    Case Else
                                        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                                        jobExecution.JobExecutionResult.JobErrorMessage = $"The Exec Proc Job '{dataRow.Field(Of String)(Silos.DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
                                End Select

                            ' A subtype 27 row runs its custom job by JOBID; an unlisted one aborts
                            ' and no job object is created, so job stays Nothing.
                            Case OperationSubType.Custom
                                Dim customJobID = dataRow.Field(Of Integer?)(Silos.DBScheduleJob.Fields.JOBID)

                                Select Case customJobID
                                    Case 1882
                                        job = New SQLTimeoutAlert(jobExecution)

                                    Case Else
                                        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                                        jobExecution.JobExecutionResult.JobErrorMessage = $"The Custom Job '{dataRow.Field(Of String)(Silos.DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
                                End Select

                            Case Else
                                jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                                jobExecution.JobExecutionResult.JobErrorMessage = $"The Job '{dataRow.Field(Of String)(Silos.DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
                        End Select

                        ' TryExecute's result replaces the whole JobExecutionResult, and the event
                        ' log ID saved above is passed in.
                        If (Not job Is Nothing) Then jobExecution.JobExecutionResult = job.TryExecute(jobExecution.EventLogID)
                    Catch err As Exception
                        ' Exceptions thrown by a job constructor or by TryExecute become a
                        ' critical abort that carries the exception message.
                        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                        jobExecution.JobExecutionResult.JobErrorMessage = $"An error occurred while executing the Job:{vbCrLf}{vbCrLf}{err.Message}"
                    End Try
                Finally
                    ' This runs even after an exception, so a created job's app database service
                    ' is cleared before completion.
                    If (Not job Is Nothing) Then job.ClearAppDbService()
                End Try
            End If
        End If

        ' Every branch that reaches this line calls CompleteJob, whether aborted or not. A custom
        ' job name is available only when a job object was created.
        jobExecution.CompleteJob(_remoteServerCacheItem, If(job IsNot Nothing, job.CustomJobName, Nothing))
        job = Nothing

        Return jobExecution.JobExecutionResult
    End Function
End Class
End Namespace
