' Supplies ISpawnParameters for this screen, with HasSpawnCallValue False until a caller sets it.
Imports RalnoRo.WinForms.Interfaces

Namespace Title.List

Public Class SpawnParameters
    Implements ISpawnParameters

    Sub New()
        Me.HasSpawnCallValue = False
    End Sub
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

End Class
End Namespace
