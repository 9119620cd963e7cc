' Spawn parameters for the DBUserRole list screen; HasSpawnCallValue defaults to False.
Imports RalnoRo.WinForms.Interfaces

Namespace DBUserRole.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    End Class

End Namespace
