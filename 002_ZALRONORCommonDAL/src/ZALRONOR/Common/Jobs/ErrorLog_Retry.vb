' Executes the ErrorLog_Retry data-layer call as a job step after logging the procedure name. The
' ProcResult decides the job outcome: unsuccessful results go to Failed, and successful ones add
' their information text, when present, before completing.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Framework
Imports ZALRONOR.Common.Jobs.Models

Namespace Global.ZALRONOR.Common.Jobs

    Public Class ErrorLog_Retry
        Inherits BaseJob

        Public Sub New(ByVal jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            AddInfo("EXEC usp_System_ProcessErrorLog_Retry", False, False)

            Dim result As ZALRONOR.Common.DAL.Framework.ProcResult = Nothing

            ' Runs once per job execution; nothing here repeats the call.
            result = RENNONOR.DataLayer.ErrorLog_Retry.Execute()

            If Not result.Success Then
                Return Me.Failed(result, Nothing)
            End If

            If result.HasInformation Then
                AddInfo(result.InformationString, True, False)
            End If

            Return JobCompletionResult

        End Function

    End Class

End Namespace
