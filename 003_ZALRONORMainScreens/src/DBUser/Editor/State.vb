' Holds an Add flag and an Edit flag, both fixed when the structure is constructed.
Namespace DBUser.Editor

Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub

End Structure

End Namespace
