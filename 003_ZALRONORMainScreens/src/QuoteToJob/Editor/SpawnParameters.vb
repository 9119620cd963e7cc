Imports RalnoRo.WinForms.Interfaces

Namespace QuoteToJob.Editor
''' <summary>
''' Pairs an optional quote ID with a flag telling whether a value was ever supplied.
''' </summary>
Public Class SpawnParameters
	Implements ISpawnParameters

#Region "Fields"

	''' <summary>
	''' Stays False until QuoteID is given a non-Nothing value.
	''' </summary>
	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Private _QuoteID As Integer? = Nothing
	Public Property QuoteID As Integer?
		Get
			Return _QuoteID
		End Get
		Set(value As Integer?)
			' Nothing is still stored here, clearing the ID.
			_QuoteID = value
			' Setting Nothing never clears HasSpawnCallValue; once True it stays True.
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

#End Region

End Class
End Namespace
