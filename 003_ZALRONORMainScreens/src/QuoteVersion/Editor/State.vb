Namespace QuoteVersion.Editor
	
	''' <summary>
	''' Add and Edit are fixed at construction and are independent of each other.
	''' </summary>
	Public Structure State
		'This structure is used to hold the editing state of a screen
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub
	End Structure

End Namespace
