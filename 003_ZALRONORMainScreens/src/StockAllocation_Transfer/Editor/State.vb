' Read-only pair of add and edit flags, built by BusinessLogic.GetState from whether a row ID is
' loaded.
Namespace StockAllocation_Transfer.Editor

	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub

	End Structure

End Namespace
