' Runs the system overnight procedure as a job, after logging its name. A failed procedure result
' becomes the job's error result. On success, any information text the procedure returns is
' written to the job log before the completion result is returned.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models

Namespace Global.ZALRONOR.Common.Jobs
Public Class Overnight
    Inherits BaseJob
#Region "Constructors"
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

#End Region

#Region "Public Methods"
    Public Overrides Function Execute() As JobExecutionResult
        AddInfo("EXEC usp_System_ProcessOvernight", False)
        Dim result As ProcResult = RENNONOR.DataLayer.Overnight.Execute 
        If Not result.Success Then
            Return [Error](result)
        Else
            If result.HasInformation Then
                AddInfo(result.InformationString, True)
            End If
            Return JobCompletionResult
        End If
    End Function
#End Region

#Region "Private Methods"

#End Region

End Class

End Namespace
