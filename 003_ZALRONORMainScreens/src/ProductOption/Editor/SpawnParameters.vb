Imports RalnoRo.WinForms.Interfaces

Namespace ProductOption.Editor
	''' <summary>
	''' Values passed in when the screen is opened. ProductID is used as the product for a new
	''' option.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters

		''' <summary>
		''' Gets or sets a value indicating whether this instance has a value that was set with the Spawn call.
		''' </summary>
		''' <value>
		'''   <c>true</c> if this instance has spawn call vale; otherwise, <c>false</c>.
		''' </value>
		''' <remarks>
		''' This boolean is set true every time a property (field) is set with a value as part of the call to this screen.
		''' </remarks>
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

		Private _ProductID As Integer? = Nothing

		Public Property ProductID As Integer?
			Get
				Return _ProductID
			End Get
			Set(value As Integer?)
				_ProductID = value
				' Setting Nothing leaves HasSpawnCallValue unchanged, so once True it stays True.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
