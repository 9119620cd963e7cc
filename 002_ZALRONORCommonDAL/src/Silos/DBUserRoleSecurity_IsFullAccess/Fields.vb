' Upper-case column names for the security group and user role keys.
Namespace Silos.DBUserRoleSecurity_IsFullAccess
Public Module Fields

    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public USERROLEID As String = "USERROLEID"

End Module
End Namespace
