' Immutable value type carrying one flag, set only through its constructor, about missing grid
' data.
Namespace Product.List
    Public Structure State
        Public ReadOnly Property HasNoGridData As Boolean

        Public Sub New(ByVal HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub
    End Structure
End Namespace
