' Immutable pair of flags, Add and Edit, for the stock editor's mode; GetState fills it from
' whether a current stock ID exists.
Namespace Stock_Add.Editor
Public Structure State
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        _Add = Add
        _Edit = Edit
    End Sub

    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property
    Private _Add As Boolean

    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property
    Private _Edit As Boolean

End Structure
End Namespace
