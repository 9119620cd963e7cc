' Passes the schedule row's backup folder and retention days to JobHelper.ManageBackups, with
' AddInfo as its progress callback, after first checking that the config can be read. A critical
' error from either step becomes the job's critical result.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Jobs
Public Class ManageBackups
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As Models.JobExecutionResult
        'Read the Config
        Dim configCacheItem = _toAppDbService.Config.Get(Nothing)

        If (Not configCacheItem.Success) Then
            Return JobCriticalErrorResult(configCacheItem, False, Nothing)
        End If

        Dim jobResult As JobHelperResult

        jobResult = JobHelper.ManageBackups(AddressOf AddInfo, _jobExecution.DBScheduleJobDataRow.Field(Of String)(DBScheduleJob.Fields.BACKUPFILEFOLDER), _jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.BACKUPRETENTIONDAYS))

        ' Only IsCriticalError is checked here, so anything else the helper reports still ends in
        ' the normal completion result.
        If (jobResult.IsCriticalError) Then Return JobCriticalErrorResult(jobResult, Nothing)

        Return JobCompletionResult
    End Function
End Class
End Namespace
