' Holds one job error message together with a flag marking whether that error is critical.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Jobs.Models
Public Class JobError
    Public Property ErrorMessage As String
    Public Property IsCriticalError As Boolean

    Public Sub New(errorMessage As String, Optional isCriticalError As Boolean = False)
        Me.ErrorMessage = errorMessage
        Me.IsCriticalError = isCriticalError
    End Sub
End Class
End Namespace
