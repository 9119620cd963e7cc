' Builds the stock-location list screen as a layout of sections, columns, rows and cells that host
' controls taken from the shared Configuration fields. CreateScreen lays out a fixed-height header
' above a content area holding the tab dock, and registers the grid panel as the "Grid" tab.
' Initialise then selects that tab, so it relies on CreateScreen having registered it.
' GetGridPanel places the grid above a strip with cancel and save buttons.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace StockLocation.List
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen; the view only arranges these controls and
        ''' does not create them.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Sub New(config As Configuration)
            _cfg = config
        End Sub
        Sub Initialise()
            ' The tab name must match the one CreateScreen passes to AddTabToTabDock.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub
        Function CreateScreen() As LayoutPanel
            ' The header height of 118 covers its three rows (32 + 32 + 29 = 93) plus the column's
            ' 10-pixel top and bottom padding (113).
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
                }
            With sections
                .Item(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                ' The title cell takes 100 percent of the width left over after the user info
                ' cell's fixed 300 pixels.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' An empty cell keeps the third header row at its 29-pixel height with no control.
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
                .Add(New ViewSection())
                .Item(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

                ' The grid panel is built and added as a tab before the tab dock is placed into
                ' the content row below.
                _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

                .Item(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From
                {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
            End With

            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetGridPanel() As Panel
            Dim gridSections As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
                }
            With gridSections
                .Item(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
                ' The 6-pixel bottom padding separates the grid from the button strip.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                ' The button strip is a fixed 35 pixels tall and holds a single 30-pixel row, so
                ' the grid section takes the remaining height.
                .Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
                .Item(1).AddViewColumn(New ViewColumn())
                .Item(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
                ' This empty cell fills the row ahead of the two 100-pixel buttons, so cancel and
                ' save come last in that row.
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            End With

            ' If the panel is smaller than 935 by 240, scrollbars appear instead of the layout
            ' shrinking further.
            Return New Panel(gridSections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
        End Function

        Private Function GetFilterPanel() As Panel
            ' Builds a single section with 20 pixels of top padding, containing one column and one
            ' default row.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}
            With sections
                .Item(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
                .Item(0).ViewColumns(0).AddRow()
            End With
            Return New Panel(sections, 64)
        End Function

    End Class
End Namespace
