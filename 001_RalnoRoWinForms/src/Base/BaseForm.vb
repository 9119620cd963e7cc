Namespace Base
    ''' <summary>
    ''' The form every window of the framework (the main window and the dialogs) derives from.
    ''' </summary>
    Public Class BaseForm
        Inherits Telerik.WinControls.UI.RadForm
    End Class
End Namespace
