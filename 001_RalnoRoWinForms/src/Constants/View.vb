Namespace Constants
    ''' <summary>
    ''' Ids given to the layout panels of a screen, so the framework and the screens can find them
    ''' with FindPanelById.
    ''' </summary>
    Public Module View
        Public Const SCREEN_PANEL As String = "SCREEN_PANEL"
        Public Const HEADER_PANEL As String = "HEADER_PANEL"
        Public Const CONTENT_PANEL As String = "CONTENT_PANEL"
        Public Const FILTER_PANEL As String = "FILTER_PANEL"
        Public Const EXPANDED_FILTER_PANEL As String = "EXPANDED_FILTER_PANEL"
        Public Const COLLAPSED_FILTER_PANEL As String = "COLLAPSED_FILTER_PANEL"
    End Module
End Namespace
