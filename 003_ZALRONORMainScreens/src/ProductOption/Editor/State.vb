' Holds two read-only flags, Add and Edit, which are fixed when the structure is built.
Namespace ProductOption.Editor
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(add As Boolean, edit As Boolean)
			_Add = add
			_Edit = edit
		End Sub
	End Structure
End Namespace
