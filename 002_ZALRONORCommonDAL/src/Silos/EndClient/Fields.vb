Namespace Silos.EndClient
''' <summary>
''' String constants give callers one place to spell each field name.
''' </summary>
Public Module Fields
  Public Const ENDCLIENTID As String = "EndClientID"
  Public Const ENDCLIENTNAME As String = "EndClientName"
  Public Const ISACTIVE As String = "IsActive"
End Module
End Namespace
