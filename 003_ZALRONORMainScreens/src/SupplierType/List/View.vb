' Builds the WinForms layout for a supplier type list screen out of nested sections, columns, rows
' and cells, filled with controls taken from the shared configuration. CreateScreen stacks a
' header section above a content section that hosts the configuration's tab dock. Before placing
' the dock, it registers a "Grid" tab whose panel comes from GetGridPanel. Initialise selects that
' same tab by name.
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SupplierType.List

	Public Class View
		''' <summary>
		''' Source of every control placed by both layout methods and of the tab dock that
		''' Initialise and CreateScreen share.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Sub Initialise()
			' The tab name must match the one CreateScreen registers, or the two methods refer to
			' different tabs.
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		Public Function CreateScreen() As LayoutPanel
			' The header is one section held at a fixed 118 pixels, filled below with three
			' fixed-height rows.
			Dim header = New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118}
			}

			header(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			header(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
			' In the first row the title takes a percentage width, while the user info cell keeps
			' a fixed 300 pixels.
			header(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
			header(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
			header(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
			header(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
			header(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			' This row gets a cell with no control, so its 29 pixels stay empty.
			header(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

			header.Add(New ViewSection())
			header(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			' GetGridPanel runs once here, so the grid panel is built before the dock goes into
			' the content row.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
			header(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

			Return New LayoutPanel(header) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		Private Function GetGridPanel() As Panel
			' Two sections: the grid at 100 percent height with 6 pixels below it, then a fixed
			' 35-pixel bar for the buttons.
			Dim content = New List(Of ViewSection)
			content.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
			content(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			content(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
			content(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			content.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
			content(1).AddViewColumn(New ViewColumn())
			content(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
			' An empty cell comes before the two 100-pixel buttons, with cancel placed ahead of
			' save.
			content(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
			content(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
			content(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

			' With AutoScroll on, scrollbars appear whenever the panel is smaller than 1150 by 240
			' pixels.
			Return New Panel(content) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}

		End Function

	End Class

End Namespace
