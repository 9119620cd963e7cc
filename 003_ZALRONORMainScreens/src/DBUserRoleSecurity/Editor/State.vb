' Immutable pair of Add and Edit flags, set only through the constructor.
Namespace DBUserRoleSecurity.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        _Add = Add
        _Edit = Edit
    End Sub

End Structure
End Namespace
