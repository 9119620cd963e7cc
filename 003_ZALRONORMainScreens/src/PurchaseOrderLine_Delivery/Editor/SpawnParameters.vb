' Carries the purchase order line ID passed when the editor is spawned, and flags whether one was
' supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace PurchaseOrderLine_Delivery.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Private _PurchaseOrderLineID As Integer? = Nothing

    Public Property PurchaseOrderLineID As Integer?
        Set(value As Integer?)
            _PurchaseOrderLineID = value
            ' The flag only ever turns on, so setting Nothing afterwards leaves it True.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
        Get
            Return _PurchaseOrderLineID
        End Get
    End Property


End Class
End Namespace
