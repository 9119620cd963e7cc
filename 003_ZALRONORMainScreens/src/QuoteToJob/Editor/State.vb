' An immutable pair of flags telling whether the quote screen is adding or editing.
Namespace QuoteToJob.Editor

Public Structure State
	Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        _Add = Add
		_Edit = Edit
    End Sub
End Structure

End Namespace
