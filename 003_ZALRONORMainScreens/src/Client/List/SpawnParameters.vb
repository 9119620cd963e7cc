' Holds the HasSpawnCallValue flag that ISpawnParameters requires, False unless set.
Imports RalnoRo.WinForms.Interfaces

Namespace Client.List
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

	End Class
End Namespace
