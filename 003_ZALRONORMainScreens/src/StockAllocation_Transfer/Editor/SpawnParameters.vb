' Carries the row id a caller passes when opening the screen.
Imports RalnoRo

Namespace StockAllocation_Transfer.Editor

	Public Class SpawnParameters
		Implements WinForms.Interfaces.ISpawnParameters


		Public Sub New()
		End Sub

		Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Private _RowID As Integer? = Nothing
		Public Property RowID As Integer?
			Get
				Return _RowID
			End Get
			Set
				' A non-Nothing value sets HasSpawnCallValue; setting Nothing later does not clear
				' it.
				_RowID = Value
				If Value IsNot Nothing Then HasSpawnCallValue = True
			End Set
		End Property

	End Class

End Namespace
