Namespace Menu
    ''' <summary>
    ''' A group of options inside a section.
    ''' </summary>
    Public Class MenuSubSection
        Inherits MenuEntry

        Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)

        Public Sub AddMenuOption(menuOption As MenuOption)
            MenuOptions.Add(menuOption)
        End Sub
    End Class
End Namespace
