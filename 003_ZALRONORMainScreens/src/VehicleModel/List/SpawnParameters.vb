' Spawn settings for this screen; by default there is no spawn call value.
Namespace VehicleModel.List
	Public Class SpawnParameters:Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	End Class
End Namespace
