Namespace Base
    ''' <summary>
    ''' The base of a screen's hand-written methods class (the screen's own CustomMethods).
    ''' </summary>
    Public MustInherit Class CustomMethods

        ''' <summary>
        ''' The screen's own initialise steps, run by its Configuration on every Initialise.
        ''' </summary>
        Public Overridable Sub Initialise()
        End Sub

    End Class
End Namespace
