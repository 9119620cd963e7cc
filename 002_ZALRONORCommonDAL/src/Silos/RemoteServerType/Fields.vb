' Upper-case column-name strings for the RemoteServerType silo, each value equal to its member
' name.
Option Explicit On
Option Strict On

Namespace Silos.RemoteServerType

''' <summary>
''' These are public mutable fields rather than constants, so any caller can reassign a name for
''' everyone.
''' </summary>
Public Module Fields
  Public ADMINNAME As String = "ADMINNAME"
  Public ISFILESERVER As String = "ISFILESERVER"
  Public ISMAILSERVER As String = "ISMAILSERVER"
  Public SEPARATORCHAR As String = "SEPARATORCHAR"
  Public SERVERTYPEID As String = "SERVERTYPEID"
  Public SERVERTYPENAME As String = "SERVERTYPENAME"
  Public ISBLOB As String = "ISBLOB"
  Public ISEMAIL As String = "ISEMAIL"
  Public ISFTP As String = "ISFTP"
End Module

End Namespace
