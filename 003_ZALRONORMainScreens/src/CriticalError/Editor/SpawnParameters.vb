' Spawn parameters that carry no values; the constructor sets HasSpawnCallValue to False.
Imports RalnoRo.WinForms.Interfaces

Namespace CriticalError.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
        HasSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
