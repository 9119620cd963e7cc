Namespace Menu
    ''' <summary>
    ''' A menu entry that opens something: choosing it raises MenuOptionSelected with its Name.
    ''' </summary>
    Public Class MenuOption
        Inherits MenuEntry
    End Class
End Namespace
