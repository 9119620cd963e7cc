' Holds the column names of the remote server result set, used as keys when reading DataRow
' fields. ApplyLinq filters rows by REMOTESERVERID and SERVERTYPEID; callers reading MasterData
' can use the other names.
Namespace Silos.RemoteServer

Public Module Fields
    Public ADMINNAME                 As String = "ADMINNAME"
    Public ALERTEMAILADDRESS         As String = "ALERTEMAILADDRESS"
    Public DISPLAYNAME               As String = "DISPLAYNAME"
    Public EMAILSIGNATURE            As String = "EMAILSIGNATURE"
    Public ISAUTODELETE              As String = "ISAUTODELETE"
    Public ISSECURE                  As String = "ISSECURE"
    Public LOGINPASSWORD             As String = "LOGINPASSWORD"
    Public PORT                      As String = "PORT"
    ''' <summary>
    ''' Must match the column returned by the procedure; ApplyLinq reads it as Integer? on each row.
    ''' </summary>
    Public REMOTESERVERID            As String = "REMOTESERVERID"
    Public ROOTFOLDER                As String = "ROOTFOLDER"
    Public SERVERNAME                As String = "SERVERNAME"
    Public SERVERTYPEID              As String = "SERVERTYPEID"
    Public SERVERTYPENAME            As String = "SERVERTYPENAME"
    Public TESTEMAILADDRESS          As String = "TESTEMAILADDRESS"
    Public UNCFOLDER                 As String = "UNCFOLDER"
    Public USERNAME                  As String = "USERNAME"
End Module

End Namespace
