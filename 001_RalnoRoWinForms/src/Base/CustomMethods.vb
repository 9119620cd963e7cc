Namespace Base
    ''' <summary>
    ''' The base of a screen's hand-written methods class (the screen's own CustomMethods).
    ''' </summary>
    Public MustInherit Class CustomMethods
    End Class
End Namespace
