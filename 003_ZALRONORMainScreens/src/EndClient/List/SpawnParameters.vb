' Carries one ISpawnParameters flag, HasSpawnCallValue, which starts as False.
Imports RalnoRo.WinForms.Interfaces


Namespace EndClient.List
Public Class SpawnParameters : Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
End Class
End Namespace
