' Carries the optional IDs handed to the contact log editor when it is spawned, and
' HasSpawnCallValue turns True once either ID is set to a value.
Namespace ContactLog_Client.Editor
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

  Public Property ClientID As Integer?
    Set(ByVal value As Integer?)
      mClientID = value
      ' Setting the ID back to Nothing leaves HasSpawnCallValue as it was, so the flag never
      ' returns to False.
      If value IsNot Nothing Then HasSpawnCallValue = True
    End Set
    Get
      Return mClientID
    End Get
  End Property
  Private mClientID As Integer? = Nothing
  Public Property ContactLogID As Integer?
    Set(ByVal value As Integer?)
      mContactLogID = value
      If value IsNot Nothing Then HasSpawnCallValue = True
    End Set
    Get
      Return mContactLogID
    End Get
  End Property
  Private mContactLogID As Integer? = Nothing


End Class
End Namespace
