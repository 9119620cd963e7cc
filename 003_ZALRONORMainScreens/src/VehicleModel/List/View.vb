' Builds the VehicleModel list screen's layout from controls held by a shared Configuration.
' CreateScreen places a fixed-height header section (a title and user-info row, a subtitle row and
' a blank row) above a content section. The content section's only cell holds the tab dock, into
' which one tab, "Grid", is registered. GetGridPanel builds that tab's panel: the grid on top,
' with a Cancel and Save button bar beneath it. Initialise selects the "Grid" tab, and both
' methods read their controls from the same Configuration kept in _cfg.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Extensions

Namespace VehicleModel.List

  Public Class View

#Region "Fields"

    ''' <summary>
    ''' Source of every control, colour-free field and tab dock the layout places; it is set once in
    ''' the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructor"

    Public Sub New(ByVal config As Configuration)
      Me._cfg = config
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Selects the tab that CreateScreen registers under the same "Grid" key, so the two literals
    ''' must stay identical.
    ''' </summary>
    Public Sub Initialise()

      ' Select the grid tab
      Me._cfg.Fields.Tabs.SelectTab("Grid")


    End Sub

#End Region

#Region "Create Screen"

    ''' <summary>
    ''' Assembles the screen section by section, then wraps the sections in a LayoutPanel marked
    ''' with the screen panel id.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      ' Header Panel *******************************************************************************************

      Dim headerPanelSectionsX As New List(Of ViewSection)

      ' The three header rows take 32 + 32 + 29 = 93 px. Adding the column's 10 px top and bottom
      ' padding gives 113 px inside this 118 px section.
      headerPanelSectionsX.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                                       .Height = 118})

      headerPanelSectionsX(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                                   .BackColor = MAINFORMSV.ApplicationColor,
                                                                   .ForeColor = MAINFORMSV.ForeColor,
                                                                   .Padding = New Padding(10, 10, 10, 10)})

      ' Rows are reached below by index (ViewRows(0), (1), (2)) in the order they are added, so
      ' reordering these AddViewRow calls moves the labels to other rows.
      headerPanelSectionsX(0).ViewColumns(0) _
                             .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                             .Height = 32})

      headerPanelSectionsX(0).ViewColumns(0).ViewRows(0) _
                             .ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent, .Width = 100})

      ' The user-info label has a fixed 300 px width, while the title beside it uses a percentage
      ' width.
      headerPanelSectionsX(0).ViewColumns(0).ViewRows(0) _
                             .ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})


      headerPanelSectionsX(0).ViewColumns(0) _
                             .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                             .Height = 32})

      headerPanelSectionsX(0).ViewColumns(0).ViewRows(1) _
                             .ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent, .Width = 100})


      headerPanelSectionsX(0).ViewColumns(0) _
                             .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                             .Height = 29})

      ' An empty cell keeps the 29 px third row as blank space under the subtitle.
      headerPanelSectionsX(0).ViewColumns(0).ViewRows(2) _
                             .ViewCells.Add(New ViewCell())


      ' Content Panel ******************************************************************************************

      headerPanelSectionsX.Add(New ViewSection())

      ' This section has no size settings of its own and only carries the content panel id for the
      ' tab dock.
      headerPanelSectionsX(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})


      ' Tabs ************************************************************************************************
      Me._cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)


      ' GetGridPanel is called on the line above, because in VB a bare parameterless method name
      ' is a call, so the grid panel is built before the tab dock is placed here as the content
      ' row's only cell.
      headerPanelSectionsX(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                            New ViewCell With {.Control = Me._cfg.Fields.Tabs.TabDock}
                                                                            }})

      ' Layout Screen ************************************************************************************************

      Return New LayoutPanel(headerPanelSectionsX) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the Grid tab's body with two stacked sections: the grid fills the first, and a 35 px
    ''' bar with the Cancel and Save buttons forms the second.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

      Dim gridPanelSections As New List(Of ViewSection)

      gridPanelSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

      gridPanelSections(0).AddViewColumn(New ViewColumn() With {
                                        .WidthSizeType = SizeType.Percent, .Width = 100,
                                        .Padding = New Padding(10, 10, 10, 10)})

      gridPanelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

      ' The 6 px bottom padding on the grid cell keeps the grid off the button bar below.
      gridPanelSections(0).ViewColumns(0).ViewRows(0) _
                          .ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      ' The 30 px button row inside this 35 px section leaves 5 px spare.
      gridPanelSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

      gridPanelSections(1).AddViewColumn(New ViewColumn())


      gridPanelSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})

      ' Cells are added in order: this blank cell, then Cancel, then Save. Each button is 100 px
      ' wide with 10 px of right padding.
      gridPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

      gridPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      gridPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


      Dim gridPanel = New RalnoRo.WinForms.Layout.Panels.Panel(gridPanelSections)

      ' Used together with AutoScroll, this follows the WinForms scrollable-control behaviour of
      ' showing scroll bars once the visible area is smaller than 1150 by 240.
      gridPanel.AutoScrollMinSize = New Size(1150, 240)
      gridPanel.AutoScroll = True


      Return gridPanel

    End Function


#End Region

  End Class


End Namespace
