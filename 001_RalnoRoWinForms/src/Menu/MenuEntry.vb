Namespace Menu
    ''' <summary>
    ''' What sections, sub-sections and options of the menus share: the name the program knows
    ''' the entry by, its captions in the top menu (where '&amp;' marks the access key) and in the
    ''' side menu, its shortcut key, and whether the side menu leaves it out.
    ''' </summary>
    Public MustInherit Class MenuEntry
        Public Property Name As String
        Public Property TopCaption As String
        Public Property LeftCaption As String
        Public Property IsExcludeLeftMenu As Boolean = False
        Public Property ShortCutKeyMapping As Keys = Keys.None
        Public Property ShortCutKeyModifier As Keys = Keys.None

        ''' <summary>
        ''' The key and modifiers together, or Keys.None when the entry has no shortcut.
        ''' </summary>
        Public ReadOnly Property ShortCutKeys As Keys
            Get
                If ShortCutKeyMapping = Keys.None Then Return Keys.None
                Return ShortCutKeyMapping Or ShortCutKeyModifier
            End Get
        End Property
    End Class
End Namespace
