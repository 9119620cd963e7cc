Namespace Interfaces
    ''' <summary>
    ''' Marks a screen's Fields class; the framework hands it back as ScreenResult.Fields.
    ''' </summary>
    Public Interface IFields
    End Interface
End Namespace
