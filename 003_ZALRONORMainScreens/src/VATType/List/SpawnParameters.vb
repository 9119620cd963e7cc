' Spawn parameters with no call value; the constructor always sets HasSpawnCallValue to False.
Namespace VATType.List
Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

	Public Sub New()
		HasSpawnCallValue = False
	End Sub

End Class
End Namespace
