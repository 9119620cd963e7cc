' Holds one job summary message as a single settable string.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Jobs.Models
Public Class JobSummary

    Public Property SummaryMessage As String

    Public Sub New(summaryMessage As String)
        Me.SummaryMessage = summaryMessage
    End Sub

End Class
End Namespace
