' Spawn parameters whose only property, HasSpawnCallValue, starts as False.
Imports RalnoRo.WinForms.Interfaces

Namespace CabType.List
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

	End Class
End Namespace
