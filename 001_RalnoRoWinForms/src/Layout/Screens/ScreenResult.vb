Namespace Layout.Screens
    ''' <summary>
    ''' What MainForm.OpenDialog returns: how the dialog closed and its fields as they were then.
    ''' </summary>
    Public Class ScreenResult
        Public Property Result As DialogResult
        Public Property Fields As Object
        Public Property HasRowVersionValidation As Boolean
    End Class
End Namespace
