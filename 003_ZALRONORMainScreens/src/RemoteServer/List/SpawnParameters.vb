' Spawn parameters for the remote server list, with the spawn-call flag starting False.
Imports RalnoRo.WinForms.Interfaces

Namespace RemoteServer.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
