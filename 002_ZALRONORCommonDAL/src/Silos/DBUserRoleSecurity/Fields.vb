' Upper-case column names of the user-role security result set, held as public module strings.
Namespace Silos.DBUserRoleSecurity
Public Module Fields

    Public USERROLESECURITYID As String = "USERROLESECURITYID"
    Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public USERROLENAME As String = "USERROLENAME"

End Module
End Namespace
