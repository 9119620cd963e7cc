' Builds the list screen's layout as nested sections, columns, rows and cells, placing controls
' that the shared Configuration already owns rather than creating them. CreateScreen stacks a
' fixed-height header over a content area whose single cell holds the tab dock, and GetGridPanel
' supplies the panel for the "Grid" tab: the grid over a row of Cancel and Save buttons.
' Initialise selects that tab by name, so it depends on CreateScreen having added it first.
Option Infer Off

Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common

Namespace Manufacturer.List

    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' The name must match the one CreateScreen passes to AddTabToTabDock.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        Public Function CreateScreen() As LayoutPanel

            ' The header section is fixed at 118 pixels. With 10 pixels of padding top and bottom,
            ' 98 are left inside, and its three rows take 32 + 32 + 29 = 93 of them.
            Dim sections As New List(Of ViewSection) From _
              {
                  New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}     'The header panel
              }

            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Title section
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The title cell is sized in percent and the user-info cell is fixed at 300 pixels, so
            ' widening the screen only widens the title.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This empty cell fills the third header row as a spacer.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The content section sets no size of its own and has one column whose single row
            ' holds the tab dock.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid panel is built and registered as a tab here, before the dock is placed in
            ' its cell on the next line.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' The grid section is sized at 100 percent, so the grid takes whatever height the
            ' fixed 35-pixel button section below leaves.
            Dim rowSections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}}
            rowSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The 6-pixel bottom padding keeps the grid off the button row.
            rowSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            rowSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            rowSections(1).AddViewColumn(New ViewColumn)
            rowSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})


            ' Cancel/Save button
            rowSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

            ' The Cancel and Save buttons are each 100 pixels wide with 10 pixels of right
            ' padding, and they follow the empty leading cell.
            rowSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            rowSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' When the panel is smaller than 1150 by 240 it scrolls rather than squeezing the grid
            ' and buttons further.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
        End Function

    End Class

End Namespace
