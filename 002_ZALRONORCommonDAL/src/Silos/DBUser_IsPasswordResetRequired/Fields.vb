' Column names for user rows as public strings, each equal to its own name, covering identity,
' contact, Windows and web user flags, temporary password, verify code and username fields.
Namespace Silos.DBUser_IsPasswordResetRequired
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
    Public VERIFYCODE As String = "VERIFYCODE"
    Public USERNAME As String = "USERNAME"
End Module

End Namespace
