' Spawn options for the client-type list screen; by default no spawn call value is set.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientType.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


    End Class

End Namespace
