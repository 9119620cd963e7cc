' Builds the layout for a list screen as a tree of sections, columns, rows and cells, and wires in
' the controls that the shared configuration supplies. CreateScreen stacks a fixed-height header
' above a content section. The content section holds a tab dock with a single tab named "Grid",
' whose panel GetGridPanel builds from the grid and a button bar. Initialise selects that tab by
' name, so it relies on CreateScreen having added it first.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels

Namespace VATRate.List
  Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As LayoutPanel
      ' The header rows total 93 px (32 + 32 + 29), and the column padding adds 20 px vertically,
      ' all inside this 118 px section.
      Dim viewSections = _
          New List(Of ViewSection) From { _
          New ViewSection With { _
              .HeightSizeType = SizeType.Absolute, _
              .Height = 118 _
          } _
      }

      'header panel
      viewSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      ' The title takes the percent-sized share of the row, and the user info label is held to a
      ' fixed 300 px beside it.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The third row gets a cell with no control, so it only reserves its 29 px of header height.
      viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

      'content panel
      viewSections.Add(New ViewSection())
      viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      'grid tab
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

      'tab dock
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With { _
          .ViewCells = New List(Of ViewCell) From { _
              New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock} _
          } _
      })

      'screen panel
      Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the tab's content from two stacked sections: a 100 percent section for the grid, and
    ''' a fixed 35 px bar below it holding the cancel and save buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panel
      'Grid tab
      Dim gridViewSections As New List(Of ViewSection) From { _
          New ViewSection With { _
              .HeightSizeType = SizeType.Percent, _
              .Height = 100 _
          } _
      }

      gridViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      gridViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The 6 px bottom padding keeps the grid clear of the button bar underneath.
      gridViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      gridViewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      gridViewSections(1).AddViewColumn(New ViewColumn)
      gridViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      ' This empty cell, with no fixed width, comes before the two 100 px button cells in the row.
      gridViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
      ' Cancel is added before Save, so it sits to the left of Save, and each button has 10 px of
      ' right padding.
      gridViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      gridViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

      ' With AutoScroll on, the panel shows scroll bars when it gets smaller than 1150 by 240 px
      ' instead of shrinking the grid further.
      Return New Panel(gridViewSections) With { _
          .AutoScrollMinSize = New Size(1150, 240), _
          .AutoScroll = True _
      }
    End Function

  End Class
End Namespace
