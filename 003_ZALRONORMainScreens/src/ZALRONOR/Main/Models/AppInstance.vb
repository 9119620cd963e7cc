Namespace Global.ZALRONOR.Main.Models

    ''' <summary>
    ''' One database the program can log in to, as Login_Instance lists them.
    ''' </summary>
    Public Class AppInstance
        Public Property AppInstanceName As String
        Public Property Server As String
        Public Property Database As String
        Public Property SecurityWebServiceURL As String
    End Class

End Namespace
