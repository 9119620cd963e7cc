' Builds the Title list screen as nested sections, columns, rows and cells, filled with controls
' taken from the configuration's Fields. CreateScreen stacks a fixed-height header above a content
' area. Before laying out the content area, it registers the grid panel in the tab dock under the
' key "Grid" and then places the dock in the single content cell. Initialise selects that same
' "Grid" key, so it relies on the tab that CreateScreen registered. The grid panel puts the grid
' above a strip holding the cancel and save buttons.
Imports RalnoRo.WinForms.Binding
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Constants.View

Namespace Title.List

	Public Class View

#Region " Variables "

		''' <summary>
		''' Source of every control placed in the layout, including the tab dock and the grid
		''' panel's buttons.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region " Initialise "

		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

		Public Sub Initialise()

			' The "Grid" key must match the name passed to AddTabToTabDock in CreateScreen, or no
			' tab is selected.
			_cfg.Fields.Tabs.SelectTab("Grid")

		End Sub

#End Region

#Region " Screen Layout "

		Public Function CreateScreen() As LayoutPanel

			Dim views As New List(Of ViewSection)
			' The header is a fixed 118 pixels high whatever the window size, with three absolute
			' rows of 32, 32 and 29 pixels inside 10-pixel padding.
			views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
			views(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			' The title takes the leftover width as 100 percent, while the user info keeps a fixed
			' 300 pixels beside it.
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' An empty cell fills the third header row, so that row only adds space below the
			' subtitle.
			views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

			views.Add(New ViewSection)
			views(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
			' The grid panel is added as a tab before the dock is placed below, so the dock
			' already holds the "Grid" tab when the layout is built.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", Me.GetGridPanel())
			views(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})})

			' The returned panel is tagged with SCREEN_PANEL, and the two sections carry the
			' HEADER_PANEL and CONTENT_PANEL ids.
			Return New LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' The grid fills a 100-percent section, and a 35-pixel section below it holds an empty
		''' leading cell followed by the two 100-pixel buttons.
		''' </summary>
		Private Function GetGridPanel() As Panel

			Dim views As New List(Of ViewSection)
			views.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
			views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' The 6-pixel bottom padding keeps the grid off the button strip.
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
			views(1).AddViewColumn(New ViewColumn)
			views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
			views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
			views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
			views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

			Dim grid_Panel As New Panel(views)
			' With AutoScroll on, the panel shows scroll bars once it is smaller than 1150 by 240
			' pixels, instead of squeezing the grid further.
			grid_Panel.AutoScrollMinSize = New Size(1150, 240)
			grid_Panel.AutoScroll = True

			Return grid_Panel

		End Function

#End Region

	End Class

End Namespace
