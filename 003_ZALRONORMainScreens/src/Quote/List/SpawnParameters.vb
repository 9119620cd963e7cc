' Implements the spawn-parameter interface with one flag, HasSpawnCallValue, which each new
' instance starts as False.
Imports RalnoRo

Namespace Quote.List
	Public Class SpawnParameters
		Implements WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Sub New()
			HasSpawnCallValue = False
		End Sub


	End Class
End Namespace
