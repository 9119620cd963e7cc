' Spawn parameters for this screen, holding one flag that defaults to False.
Imports RalnoRo.WinForms.Interfaces

Namespace Location.List
Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
