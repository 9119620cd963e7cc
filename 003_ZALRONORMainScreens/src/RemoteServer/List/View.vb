' Builds the remote server list screen from the configuration's fields. A fixed-height header
' holds the title, user info, subtitle and add button, above a content area that hosts the tab
' dock. The grid sits in its own scrolling panel, which is registered as the "Grid" tab while the
' screen is built. Initialise selects that same tab by name.
Imports RalnoRo.WinForms.Layout

Namespace RemoteServer.List
Public Class View
    ''' <summary>
    ''' Supplies the labels, button, grid and tab dock that the layout places.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As Panels.LayoutPanel

        ' Sections, columns and rows are looked up by index right after being added, so each Add
        ' must come before the matching Item, ViewColumns or ViewRows lookup.
        Dim lst As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        With lst

            'Header Panel
            .Add(New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header height of 118 covers rows of 32, 32 and 29 (93 in total) plus 10 top and
            ' 10 bottom padding, which leaves 5 spare.
            .Item(0).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title is set to 100 percent beside a fixed 300-wide user info cell.
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            .Item(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .Item(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.AddRemoteServerButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell)

            'Content Panel
            .Add(New Views.ViewSection)
            .Item(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The grid panel is added as the "Grid" tab before the dock is placed, under the name
            ' Initialise selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            .Item(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        End With

        Return New Panels.LayoutPanel(lst) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetGridPanel() As Panels.Panel

        Dim lst As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        With lst

            'Grid Panel
            .Add(New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            .Item(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        End With

        ' With a minimum scroll size of 1150 by 200, the panel shows scroll bars when its area is
        ' smaller than that, rather than shrinking the grid further.
        Return New Panels.Panel(lst) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

    End Function

End Class
End Namespace
