Namespace Security
    ''' <summary>
    ''' The signed-in user (Settings.WFSV.CurrentUser).
    ''' </summary>
    Public Class User
        Public Property UserID As Integer
        Public Property UserName As String
        Public Property DisplayName As String
        Public Property UserRole As String
        Public Property DatabaseID As Integer?
        Public Property IsTemporaryPassword As Boolean
        ''' <summary>
        ''' Each User starts with its own empty SecurityContext, so until groups are set
        ''' GetPermissionType denies every group unless isFullAccessWhenMissing is True.
        ''' </summary>
        Public Property SecurityContext As New SecurityContext
    End Class
End Namespace
