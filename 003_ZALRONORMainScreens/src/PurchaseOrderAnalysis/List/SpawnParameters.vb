' Spawn parameters for this list screen, carrying only the HasSpawnCallValue flag, which starts as
' False.
Imports RalnoRo.WinForms.Controls

Namespace PurchaseOrderAnalysis.List
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue


        Public Sub New()
        End Sub



    End Class

End Namespace
