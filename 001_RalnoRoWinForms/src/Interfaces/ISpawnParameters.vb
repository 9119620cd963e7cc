Namespace Interfaces
    ''' <summary>
    ''' The parameters a screen is opened with (MainForm.OpenScreen / OpenDialog).
    ''' </summary>
    Public Interface ISpawnParameters
        Property HasSpawnCallValue As Boolean
    End Interface
End Namespace
