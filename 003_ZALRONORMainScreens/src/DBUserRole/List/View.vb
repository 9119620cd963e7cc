' Builds the DBUserRole list screen layout from the controls held in a Configuration's Fields.
' CreateScreen stacks a fixed-height header section over a content section. Before filling the
' content section, it registers the "Grid" tab, built by GetGridPanel, in the tab dock, and the
' dock fills that section. Initialise selects the tab by the same "Grid" name, so it relies on
' CreateScreen having added it. Every panel is composed as sections, then columns, rows and cells,
' each sized either absolutely or by percent.
Imports ZALRONOR.Common.Constants
Imports ZALRONOR.Common.Models
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace DBUserRole.List
Public Class View

    ''' <summary>
    ''' Supplies every control placed in the layout and the tab container; set once in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "  Constructor(s)  "

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "  Initialise  "

    ''' <summary>
    ''' The name must match the one passed to AddTabToTabDock in CreateScreen.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

#End Region

#Region "  Layout  "

    Public Function CreateScreen() As LayoutPanel

        Dim Sections = New List(Of ViewSection)

        ' Header rows total 32 + 32 + 29 = 93, plus top and bottom padding of 10 each gives 113,
        ' which fits inside this 118-high section.
        Sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
        Sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                           .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)
                                                           })

        Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        ' The title cell is sized by percent while the user-info label beside it is fixed at 300
        ' wide.
        Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})

        Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' An empty cell only reserves the third, 29-high row beneath the subtitle.
        Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        Sections.Add(New ViewSection)

        ' This column has no row until the tab dock is placed in it below, after the Grid tab is
        ' registered.
        Sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Add to the grid tab, and add that tab to the tabdock
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' Add the tab container the content panel
        Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                                                                }})

        ' The screen-panel id tags the returned root layout.
        Return New LayoutPanel(Sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Lays out the grid tab: the grid fills a 100 percent section, above a 35-high strip holding
    ''' one 30-high row of buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panel

        Dim Sections = New List(Of ViewSection)
        Sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        ' The bottom padding of 6 separates the grid from the button strip.
        Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        Sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
        Sections(1).AddViewColumn(New ViewColumn())

        Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
        ' The empty cell comes first in the row, ahead of the Cancel and Save cells, which are
        ' each 100 wide with 10 right padding.
        Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

        ' Cancel button
        Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton,
                                                    .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' Save button
        Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton,
                                                    .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        ' AutoScroll with a minimum of 935 by 240 offers scrolling when the panel is shown smaller
        ' than that.
        Return New Panel(Sections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds a single-section panel with 20 top padding and one row added through AddRow, passing
    ''' 41 to the Panel constructor.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        Dim Sections = New List(Of ViewSection)
        Sections.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        Sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        Sections(0).ViewColumns(0).AddRow()

        Return New Panel(Sections, 41)

    End Function

#End Region

End Class
End Namespace
