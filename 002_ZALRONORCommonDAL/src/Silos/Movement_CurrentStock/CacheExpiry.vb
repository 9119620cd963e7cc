' Declares a class holding no state and only an empty constructor.
Namespace Silos.Movement_CurrentStock

  Public Class CacheExpiry

    Public Sub New()
    End Sub

  End Class

End Namespace
