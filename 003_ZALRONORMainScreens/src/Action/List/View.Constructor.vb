' Keeps the configuration passed at construction and, on Initialise, selects its tab named Grid.
Namespace Action.List
    Public Partial Class View
        Private ReadOnly _cfg As Configuration
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub
    End Class
End Namespace
