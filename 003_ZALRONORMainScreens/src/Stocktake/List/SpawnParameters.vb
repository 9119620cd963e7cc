' Carries spawn parameters for the stocktake list; a new instance starts with HasSpawnCallValue
' False.
Namespace Stocktake.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        HasSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
End Class
End Namespace
