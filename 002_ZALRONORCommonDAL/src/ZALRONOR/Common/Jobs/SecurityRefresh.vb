' Runs the security refresh job: it expires every cache entry, processes all security through
' SecurityHelper with the base job's info, warning and error callbacks, and finishes with the base
' job's completion result.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Jobs
Public Class SecurityRefresh
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
        RENNONOR.DataLayer.ExpireAllCache()

        Dim securityResult As JobHelperResult = SecurityHelper.ProcessAllSecurity(_toAppDbService, AddressOf AddInfo, AddressOf AddWarning, AddressOf AddError)
        If securityResult.IsCriticalError Then Return CompleteWithError(securityResult.CriticalErrorMessage)

        ' The clear procedure runs only when no error was added during processing, so any error
        ' leaves it unrun; a critical error or a failed clear call ends the job at once through
        ' CompleteWithError.
        If Not HasErrors Then
            Dim clearSecurityRefreshResult As ProcResult = _toAppDbService.Config_ClearSecurityRefresh.Execute
            If Not clearSecurityRefreshResult.Success Then Return CompleteWithError(clearSecurityRefreshResult)
        End If

        Return JobCompletionResult
    End Function

End Class
End Namespace
