' Spawn parameters for the purchase order list screen, which carry no call value.
Namespace PurchaseOrder.List
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
            ' A new instance defaults to having no spawn call value.
            Me.HasSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    End Class
End Namespace
