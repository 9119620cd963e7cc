' Builds the client-type list screen as nested layout sections, with a fixed header above a
' content area that hosts a tab dock. CreateScreen lays out the header labels, then registers the
' grid panel from GetGridPanel as the "Grid" tab before placing the tab dock in the content
' section. Every control comes from the shared configuration's Fields, so the view only arranges
' controls it does not create. Initialise selects the "Grid" tab, which exists only after
' CreateScreen has added it.
Namespace ClientType.List

Public Class View
  ''' <summary>
  ''' Source of every control placed on the screen, and of the tab dock whose state Initialise
  ''' changes.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "Constructor"

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Initialise"

  ''' <summary>
  ''' Relies on the tab name matching the one registered in CreateScreen, so call it after the
  ''' screen is built.
  ''' </summary>
  Public Sub Initialise()
    _cfg.Fields.Tabs.SelectTab("Grid")
  End Sub

#End Region

#Region "Create Screen"

  ''' <summary>
  ''' Creates and returns a layout panel from configuration.
  ''' </summary>
  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    ' The header section is 118 high: its three rows take 32 + 32 + 29 = 93, and the column's 10
    ' top and bottom padding brings this to 113.
    Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
      New RalnoRo.WinForms.Layout.Views.ViewSection With {
        .HeightSizeType = SizeType.Absolute, .Height = 118
      }
    }

    screenSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MAINFORMSV.ApplicationColor,
      .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)})

    screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    ' The title cell takes the row's percent width, while the user-info cell beside it keeps a
    ' fixed 300.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = SizeType.Percent, .Width = 100})
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
      .WidthSizeType = SizeType.Absolute, .Width = 300})

    screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = SizeType.Percent, .Width = 100})

    screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' An empty cell fills the third header row, leaving it as a blank 29-high band.
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

    ' This section gets no size settings, unlike the fixed header above it.
    screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
    screenSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

    ' Builds the grid panel here and registers it under "Grid", the same name Initialise selects.
    _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

    screenSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
      }
    })

    Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
  End Function

#End Region

#Region "Private functions"

  ''' <summary>
  ''' Build the grid layout panel.
  ''' </summary>
  Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
      New RalnoRo.WinForms.Layout.Views.ViewSection With {
        .HeightSizeType = SizeType.Percent, .Height = 100
      }
    }

    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
    ' The 6 bottom padding separates the grid from the button footer below it.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' A fixed 35-high footer holds a single 30-high row of buttons.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 35})

    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)

    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 30})

    ' An empty cell comes first in the row, so the Cancel and Save buttons follow it in that
    ' order.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.GridCancelButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)})

    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.GridSaveButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)})

    ' AutoScroll is enabled with a minimum scroll size of 1150 by 240.
    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
  End Function

#End Region

End Class
End Namespace
