Namespace Helpers
    ''' <summary>
    ''' The framework library's own version.
    ''' </summary>
    Public NotInheritable Class WFVersionHelper
        Public Shared Function GetVersionNumberAsString() As String
            Return GetType(WFVersionHelper).Assembly.GetName().Version.ToString()
        End Function
    End Class
End Namespace
