Namespace Menu
    ''' <summary>
    ''' A top-level menu: sub-sections and options of its own, kept in the order they were added
    ''' (Entries).
    ''' </summary>
    Public Class MenuSection
        Inherits MenuEntry

        Public ReadOnly Property MenuSubSections As New MenuList(Of MenuSubSection)
        Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)
        Public ReadOnly Property Entries As New List(Of MenuEntry)

        Public Sub AddSubSection(subSection As MenuSubSection)
            MenuSubSections.Add(subSection)
            Entries.Add(subSection)
        End Sub

        Public Sub AddMenuOption(menuOption As MenuOption)
            MenuOptions.Add(menuOption)
            Entries.Add(menuOption)
        End Sub
    End Class
End Namespace
