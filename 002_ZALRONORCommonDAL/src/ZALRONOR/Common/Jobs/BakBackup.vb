' Runs the BAK backup job by handing the work to JobHelper. The helper gets the schedule row along
' with the source database, target database and app database service held by the base job.
' BAKBackup receives AddInfo so its progress lands in this job's log. Only a critical error from
' the helper fails the job; every other outcome returns the base completion result.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Framework
Imports ZALRONOR.Common.Models
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Parameters
Imports ZALRONOR.Common.Exceptions
Imports ZALRONOR.Common.Logic
Imports ZALRONOR.Common.Interfaces
Imports ZALRONOR.Common.Enumerations
Imports ZALRONOR.Common.UserInput
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Collections
Imports ZALRONOR.Common.Jobs.Models
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures.Attributes
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage

Namespace Global.ZALRONOR.Common.Jobs

    Public Class BakBackup
        Inherits BaseJob

        Public Sub New(ByVal jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            Dim jobHelper As New JobHelper(_jobExecution.DBScheduleJobDataRow,
                                           _fromDatabase,
                                           _toDatabase,
                                           _toAppDbService)

            Dim jobHelperResult As JobHelperResult =
                jobHelper.BAKBackup(New Action(Of String, Boolean)(AddressOf AddInfo), False)

            If jobHelperResult.IsCriticalError Then
                Return Me.Failed(jobHelperResult.CriticalErrorMessage, Nothing)
            End If

            Return MyBase.JobCompletionResult

        End Function

    End Class

End Namespace
