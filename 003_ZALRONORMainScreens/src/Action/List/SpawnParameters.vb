' Spawn parameters for the action list, with HasSpawnCallValue defaulting to False.
Imports RalnoRo.WinForms.Interfaces

Namespace Action.List
Public Class SpawnParameters
    Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
End Class
End Namespace
