' Spawn parameters for this list screen, carrying only a HasSpawnCallValue flag that starts False.
Namespace ProductionList.List
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Public Properties "
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
#End Region

  End Class
End Namespace
