' Spawn parameters for this editor; the only setting, HasSpawnCallValue, defaults to False.
Imports RalnoRo.WinForms.Interfaces

Namespace Stock_Add.Editor
    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    End Class
End Namespace
