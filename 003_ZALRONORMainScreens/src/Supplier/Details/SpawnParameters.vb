' Holds an optional supplier ID for ISpawnParameters and sets HasSpawnCallValue once an actual
' value is given.
Namespace Supplier.Details
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Private _SupplierID As Integer? = Nothing

  Public Property SupplierID As Integer?
    Get
      Return _SupplierID
    End Get
    Set(value As Integer?)
      _SupplierID = value
      ' Assigning Nothing afterwards leaves the flag True, since only a value ever sets it.
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
