' Builds the fixed layout of a list screen: a 118-pixel header holding title, user-info and
' subtitle labels above a content area holding a tab dock. CreateScreen assembles both sections
' and, on the way, builds the grid panel with its save and cancel buttons and registers it as the
' "Grid" tab. Initialise selects that tab by the same name, so the two names must stay identical.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports ZALRONOR.Main.UserPermissionLevel

Namespace CabType.List
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As LayoutPanel
      Dim viewSections As New List(Of ViewSection)
      ' Header rows take 32 + 32 + 29 = 93 pixels, and the column's 10-pixel top and bottom
      ' padding add 20 more, giving 113, which fits inside this 118-pixel section.
      viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
      viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      ' Beside the 100-percent title cell, the user-info label keeps a fixed 300-pixel width.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The third row only gets an empty cell, which reserves 29 pixels below the subtitle.
      viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      viewSections.Add(New ViewSection)
      viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      ' The grid panel is built here and stored in the tab dock under "Grid" before the dock
      ' control is placed in the content section.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}.ToList()})

      Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetGridPanel() As Panel
      Dim viewSections As New List(Of ViewSection)
      viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
      viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The 6-pixel bottom padding keeps a gap between the grid and the button strip below it.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      viewSections(1).AddViewColumn(New ViewColumn)
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      ' An empty cell comes before the two fixed 100-pixel buttons, so cancel sits left of save.
      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

      ' Scrollbars appear once the panel gets smaller than 1150 by 240 pixels, instead of
      ' squeezing the grid and buttons.
      Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function
  End Class
End Namespace
