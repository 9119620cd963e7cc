Imports RalnoRo.WinForms.Interfaces

Namespace Models
    ''' <summary>
    ''' A screen or dialog to open once the current one has finished (MainForm.NextScreenNavigation).
    ''' </summary>
    Public Class NavigationItem
        Public Property ConfigurationType As Type
        Public Property SpawnParameters As ISpawnParameters
        Public Property IsDialog As Boolean = False
    End Class
End Namespace
