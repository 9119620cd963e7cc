' Holds the name of the count column in the action-count result.
Namespace Silos.ContactLog_ActionCount
  Public Module Fields
    Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
  End Module
End Namespace
