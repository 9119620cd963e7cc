' Holds one informational message as a single settable string.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Jobs.Models
Public Class JobInfo

    Public Property InfoMessage As String

    Public Sub New(infoMessage As String)
        Me.InfoMessage = infoMessage
    End Sub

End Class
End Namespace
