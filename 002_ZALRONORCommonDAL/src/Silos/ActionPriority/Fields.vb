' Holds the ActionPriority column names as public strings, each equal to its own name.
Namespace Silos.ActionPriority
  Public Module Fields

    Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"

  End Module
End Namespace
