' Holds the editor's two modes, add and edit, as read-only flags set at construction.
Namespace Stocktake.Editor

    Public Structure State
        'Properties'
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        'Constructor'
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub
    End Structure
End Namespace
