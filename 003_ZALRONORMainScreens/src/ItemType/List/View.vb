' Builds a list screen as nested sections, columns, rows and cells, each cell holding a control
' taken from the shared configuration's fields. CreateScreen stacks a fixed-height header over a
' content area whose single cell holds the tab dock. It also registers a "Grid" tab whose panel
' comes from GetGridPanel. Initialise selects that tab by the same name, so the name must match
' the one registered in CreateScreen.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Layout.Views

Namespace ItemType.List

Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub

    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Creates list screen panels returning screen panel
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim sections As List(Of ViewSection) = New List(Of ViewSection)

        ' The header section is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93 of
        ' that, and the column adds 10 pixels of padding on every side.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                       .BackColor = MAINFORMSV.ApplicationColor,
                                                       .ForeColor = MAINFORMSV.ForeColor,
                                                       .Padding = New Padding(10, 10, 10, 10)})
        ' Rows and cells are reached by index. ViewRows(n) depends on the order of the AddViewRow
        ' calls, so inserting a row shifts every later index.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' On the title row, the title cell is sized by percent and the user-info label by a fixed
        ' 300-pixel width.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The third row holds only an empty cell, so it acts as 29 pixels of spacing below the
        ' subtitle.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' No size type or height is set for the content section, so it uses the ViewSection
        ' defaults.
        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' GetGridPanel is called here. Its panel is added to the tab dock before the dock itself
        ' is placed in the content cell below.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell)(New ViewCell() {
            New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
            }
            )})

        Return New LayoutPanel(sections) With
                   {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the Grid tab's body: a section at 100 percent holding the grid, over a 35-pixel
    ''' section with the Cancel and Save buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panels.Panel
        Dim sections As List(Of ViewSection) = New List(Of ViewSection)
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' The 6-pixel bottom padding separates the grid from the button bar.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        sections(1).AddViewColumn(New ViewColumn())
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' A leading empty cell with no size set comes before the two 100-pixel button cells on the
        ' same 30-pixel row.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, scrollbars appear once the panel is smaller than 1150 by 240 pixels.
        Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

End Class

End Namespace
