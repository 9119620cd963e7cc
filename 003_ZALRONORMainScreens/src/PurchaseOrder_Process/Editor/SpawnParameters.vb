' Carries the purchase order ID a caller opens the editor with; setting a non-Nothing ID turns
' HasSpawnCallValue on, and setting Nothing afterwards leaves it on.
Imports RalnoRo.WinForms.Interfaces 
Namespace PurchaseOrder_Process.Editor
Public Class SpawnParameters
	Implements ISpawnParameters

  Public Sub New()
  End Sub

	Public Property HasSpawnCallValue As Boolean = FALSE Implements ISpawnParameters.HasSpawnCallValue
	Private _PurchaseOrderID As Integer?
	Public Property PurchaseOrderID As Integer?
    Get
      Return _PurchaseOrderID
    End Get
    Set
      _PurchaseOrderID = Value
      If Value IsNot Nothing Then HasSpawnCallValue = True
    End Set
  End Property
End Class

End Namespace
