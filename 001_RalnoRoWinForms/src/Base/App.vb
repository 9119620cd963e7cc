Namespace Base
    ''' <summary>
    ''' Gives every part of the program the main window, typed as the framework's MainForm.
    ''' </summary>
    Public NotInheritable Class App
        Public Shared Property MainForm As MainForm
    End Class
End Namespace
