' Column names for user rows, kept as public strings that each equal their own name.
Namespace Silos.DBUser_IsNotTwoFactorSent
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"

End Module
End Namespace
