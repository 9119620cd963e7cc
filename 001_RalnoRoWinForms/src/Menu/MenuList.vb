Namespace Menu
    ''' <summary>
    ''' Menu entries in the order they were added, also found by Name.
    ''' </summary>
    Public Class MenuList(Of T As MenuEntry)
        Inherits List(Of T)

        ''' <summary>
        ''' The entry of that name; a name not in the list throws, as a missing key does.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Dim entry As T = Me.FirstOrDefault(Function(e) e.Name = name)
                If entry Is Nothing Then Throw New KeyNotFoundException($"The menu has no entry named '{name}'.")
                Return entry
            End Get
        End Property
    End Class
End Namespace
