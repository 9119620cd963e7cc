' Column names of the permissions result set, used to read fields from its rows; ApplyLinq filters
' on USERROLEID.
Namespace Silos.Permissions
Public Module Fields
Public DBUSERID As String = "DBUSERID"
Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
Public SECURITYGROUPID As String = "SECURITYGROUPID"
Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
Public SQLROLENAME As String = "SQLROLENAME"
Public USERNAME As String = "USERNAME"
Public USERROLEADMINNAME As String = "USERROLEADMINNAME"
Public USERROLEID As String = "USERROLEID"
Public USERROLENAME As String = "USERROLENAME"
Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
End Module
End Namespace
