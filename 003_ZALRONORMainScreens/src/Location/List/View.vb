' Builds the location list screen as nested sections, columns, rows and cells of controls taken
' from the shared configuration. A fixed-height header shows the title, user info and subtitle
' labels, and the content section holds the tab dock whose "Grid" tab wraps the grid. Initialise
' selects that "Grid" tab, which CreateScreen registers.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views


Namespace Location.List
Public Class View

	''' <summary>
	''' Supplies every control placed on the screen, including the tab dock and the grid.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub


	''' <summary>
	''' Pick any special stuff here relating to Form Control and Tab Control layout.
	''' Anything here should relate directly to actually constructing the screen.
	''' </summary>
	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub


	''' <summary>
	''' The View.CreateScreen() method provides the presentation layer of the screen.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		Dim sections As New List(Of Views.ViewSection)

		sections.Add(New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
		With sections
			' The header column carries the application colours, and its 10-pixel padding
			' surrounds all three header rows.
			.Item(0).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			With .Item(0).ViewColumns(0)
				.AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
				' The title cell takes 100 percent of the width left after the fixed 300-pixel
				' user info cell, so only the title stretches when the screen is resized.
				.ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
				.ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
				.AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
				.ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

				.AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
				' An empty cell keeps the third 29-pixel row as spacing below the subtitle.
				.ViewRows(2).ViewCells.Add(New Views.ViewCell)
			End With
		End With

		sections.Add(New Views.ViewSection)
		With sections.Item(1)
			.AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			' Registers the grid panel under the "Grid" key, the same key Initialise selects.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			.ViewColumns(0).AddViewRow(New Views.ViewRow() With {.ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
		End With

		Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
	End Function
	''' <summary>
	''' Wraps the grid in one full-size cell with 10-pixel padding and a 6-pixel bottom gap.
	''' </summary>
	Private Function GetGridPanel() As Panels.Panel
		Dim sections As New List(Of Views.ViewSection)

		'grid panel
		sections.Add(New Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

		With sections
			.Item(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			With .Item(0).ViewColumns(0)
				.AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
				.ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			End With
		End With

		' With these scroll settings, a client area smaller than 1150 by 200 pixels scrolls
		' instead of squeezing the grid.
		Return New Panels.Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 200), .AutoScroll = True}
	End Function

End Class
End Namespace
