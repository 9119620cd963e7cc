' Carries the optional product and product type IDs passed when the list is spawned. Giving either
' ID a value sets HasSpawnCallValue to True.
Namespace Stock_Total.List
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Private _ProductID As Integer? = Nothing
		Public Property ProductID() As Nullable(Of Integer)
			Get
				Return Me._ProductID
			End Get
			Set(ByVal Value As Nullable(Of Integer))
				Me._ProductID = Value
				' Assigning Nothing leaves the flag as it is, so once it is True it stays True.
				If Value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

		Private _ProductTypeID As Integer? = Nothing
		Public Property ProductTypeID() As Nullable(Of Integer)
			Get
				Return Me._ProductTypeID
			End Get
			Set(ByVal Value As Nullable(Of Integer))
				Me._ProductTypeID = Value
				If Value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property
	End Class
End Namespace
