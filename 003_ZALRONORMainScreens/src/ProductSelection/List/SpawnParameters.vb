Namespace ProductSelection.List
	''' <summary>
	''' HasSpawnCallValue defaults to False, so the screen populates automatically only when the
	''' caller sets it.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		''' <summary>
		''' Determines if the UserControl should populate the screen automatically when spawned
		''' </summary>
		''' <value>
		''' <c>true</c> if the screen should populate automatically; otherwise, <c>false</c>.
		''' </value>
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

	End Class
End Namespace
