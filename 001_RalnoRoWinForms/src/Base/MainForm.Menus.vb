Namespace Base

    Partial Public MustInherit Class MainForm

        ''' <summary>
        ''' Called by the screens after a refresh (when the data layer asks for menu counts to be
        ''' refreshed). Redraws both menus; a program whose menu captions carry counts overrides it.
        ''' </summary>
        Public Overridable Sub RefreshMenuItems()
            LeftMenu.Refresh()
            TopMenu.Refresh()
        End Sub

    End Class

End Namespace
