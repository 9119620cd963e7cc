' Immutable value that records, once at construction, whether the list grid lacks data.
Namespace Job_Cost.List
    Public Structure State

        Public Sub New(HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub


        Public ReadOnly Property HasNoGridData As Boolean

    End Structure

End Namespace
