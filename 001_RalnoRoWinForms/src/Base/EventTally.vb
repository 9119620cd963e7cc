Namespace Base
    ''' <summary>
    ''' Counts events in progress (Configuration.TabFilterEventTally): a screen increments it when
    ''' a tab filter event starts and decrements it when it ends, and skips nested work while it
    ''' has events.
    ''' </summary>
    Public Class EventTally
        Private _count As Integer = 0

        Public ReadOnly Property HasEvents As Boolean
            Get
                Return _count > 0
            End Get
        End Property

        Public Sub Increment()
            _count += 1
        End Sub

        Public Sub Decrement()
            If _count > 0 Then _count -= 1
        End Sub

        Public Sub Reset()
            _count = 0
        End Sub
    End Class
End Namespace
