' Read-only pair of flags marking the editor as adding a new order or editing an existing one.
Imports ZALRONOR.Common

Namespace PurchaseOrder_Delivery.Editor
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub

	End Structure
End Namespace
