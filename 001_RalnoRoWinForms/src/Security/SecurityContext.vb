Namespace Security
    ''' <summary>
    ''' The signed-in user's permission on each security group, as the database's permissions give
    ''' it (one row per group with the group's name and the permission type's id).
    ''' </summary>
    Public Class SecurityContext
        Private ReadOnly _groups As New Dictionary(Of String, PermissionType)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Fills the groups from a permissions table. The database's ids are 1 FullAccess, 2
        ''' ReadOnly and 3 AccessDenied.
        ''' </summary>
        Public Sub New(permissions As DataTable, Optional securityGroupColumn As String = "SECURITYGROUPNAME", Optional permissionTypeIdColumn As String = "PERMISSIONTYPEID")
            If permissions Is Nothing Then Exit Sub
            For Each row As DataRow In permissions.Rows
                If row.IsNull(securityGroupColumn) OrElse row.IsNull(permissionTypeIdColumn) Then Continue For
                SetPermissionType(CStr(row(securityGroupColumn)), FromDatabaseId(CInt(row(permissionTypeIdColumn))))
            Next
        End Sub

        Public Shared Function FromDatabaseId(permissionTypeId As Integer) As PermissionType
            Select Case permissionTypeId
                Case 1
                    Return PermissionType.FullAccess
                Case 2
                    Return PermissionType.ReadOnly
                Case Else
                    Return PermissionType.AccessDenied
            End Select
        End Function

        ''' <summary>
        ''' Where a group is given twice, the more open permission stands.
        ''' </summary>
        Public Sub SetPermissionType(securityGroup As String, permissionType As PermissionType)
            Dim existing As PermissionType
            If _groups.TryGetValue(securityGroup, existing) AndAlso existing < permissionType Then Exit Sub
            _groups(securityGroup) = permissionType
        End Sub

        ''' <summary>
        ''' A group the user has no row for is denied, unless isFullAccessWhenMissing says otherwise.
        ''' </summary>
        Public Function GetPermissionType(securityGroup As String, Optional isFullAccessWhenMissing As Boolean = False) As PermissionType
            Dim result As PermissionType
            If securityGroup IsNot Nothing AndAlso _groups.TryGetValue(securityGroup, result) Then Return result
            Return If(isFullAccessWhenMissing, PermissionType.FullAccess, PermissionType.AccessDenied)
        End Function
    End Class
End Namespace
