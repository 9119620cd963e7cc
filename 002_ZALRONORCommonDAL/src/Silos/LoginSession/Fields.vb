' Column-name constants for login-session rows, each holding its own name in upper case.
Namespace Silos.LoginSession

    Public Module Fields
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public DBUSERID As String = "DBUSERID"
        Public PROCESSID As String = "PROCESSID"
        Public SESSIONID As String = "SESSIONID"
    End Module

End Namespace
