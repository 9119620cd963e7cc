' Column names for user rows as public strings, each equal to its own name, covering identity,
' contact, Windows-user, email-change, verify-code and sign-up fields.
Namespace Silos.DBUser_IsNotVerified
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
    Public ISEMAILADDRESSCHANGE As String = "ISEMAILADDRESSCHANGE"
    Public VERIFYCODE As String = "VERIFYCODE"
    Public ISADMINSIGNUP As String = "ISADMINSIGNUP"
End Module

End Namespace
