' Carries spawn parameters for the purchase order delivery list; HasSpawnCallValue stays False
' unless a caller sets it.
Namespace PurchaseOrder_Delivery.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    End Class

End Namespace
