' Holds the application database connection settings as plain settable properties, with no
' validation or defaults applied.
Namespace Framework
Public Class AppDBCredentials
    Public Property APPNAMESPACE As String
    Public Property Server As String
    Public Property ServerShortName As String
    Public Property Database As String
    Public Property UserName As String
    Public Property Password As String
    Public Property IsAzure As Boolean
End Class
End Namespace
