' Holds one job warning message as a single settable string.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Jobs.Models
Public Class JobWarning

    Public Property WarningMessage As String

    Public Sub New(warningMessage As String)
        Me.WarningMessage = warningMessage
    End Sub

End Class
End Namespace
