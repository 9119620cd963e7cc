' Carries the purchase order ID passed when this details screen is opened, and flags through the
' spawn interface whether any value was supplied at all.
Namespace PurchaseOrder.Details

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Presence "

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

#End Region

#Region " Local Parameters "

        'Screen Properties

        Private _PurchaseOrderID As Integer? = Nothing
        Public Property PurchaseOrderID() As Integer?
            Get
                Return Me._PurchaseOrderID
            End Get
            Set(ByVal value As Integer?)
                Me._PurchaseOrderID = value
                ' Only a non-null ID sets the flag, and assigning Nothing afterwards leaves it
                ' True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

#End Region

    End Class

End Namespace
