' Column names for DBUserRole rows; CacheItem.ApplyLinq reads its three Boolean filter columns
' through these names.
Namespace Silos.DBUserRole
''' <summary>
''' Field names for DBUserRole
''' </summary>
Public Module Fields
   ''' <summary>
   ''' These are public mutable fields, not constants, so any assignment changes the column name
   ''' every later lookup uses.
   ''' </summary>
   Public ADMINNAME As String = "ADMINNAME"
   Public ISADMIN As String = "ISADMIN"
   Public ISNOTSQLROLE As String = "ISNOTSQLROLE"
   Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
   Public ISSYSTEM As String = "ISSYSTEM"
   Public ISUSERDEFINED As String = "ISUSERDEFINED"
   Public SQLROLENAME As String = "SQLROLENAME"
   Public USERROLEID As String = "USERROLEID"
   Public USERROLENAME As String = "USERROLENAME"
   Public ISWEBUSER As String = "ISWEBUSER"
   Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
   Public ISWEBSERVICEUSER As String = "ISWEBSERVICEUSER"
End Module
End Namespace
