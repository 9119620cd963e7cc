' Holds two read-only flags, Add and Edit, which are fixed at construction.
Namespace Client.Details

    Public Structure State
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub

        Public ReadOnly Property Add() As Boolean
        Public ReadOnly Property Edit() As Boolean

    End Structure

End Namespace
