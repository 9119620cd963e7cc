Namespace Silos.Config_SMSAlertRecipientList
''' <summary>
''' Column names of the usp_System_GetConfig_SMSAlertRecipientList result: one row per alert
''' recipient.
''' </summary>
Public Module Fields
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
End Module
End Namespace
