Namespace Interfaces
    ''' <summary>
    ''' A stretchy control that sizes itself when the layout row holding it is resized.
    ''' </summary>
    Public Interface IManualResize
        Sub Resized()
    End Interface
End Namespace
