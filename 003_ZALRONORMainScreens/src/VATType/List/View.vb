' Builds the WinForms layout for a list screen: a fixed-height header band above a content area
' holding a tab dock with a "Grid" tab, which contains the grid plus Cancel and Save buttons.
' CreateScreen nests sections, columns, rows and cells around controls taken from the
' configuration's Fields. GetGridPanel builds the inner panel that CreateScreen registers as the
' "Grid" tab. Initialise selects that tab by the same name.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace VATType.List
	Public Class View

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Sub Initialise()
			' The name must match the one passed to AddTabToTabDock in CreateScreen.
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		Public Function CreateScreen() As LayoutPanel
			' The header's three rows take 32 + 32 + 29 = 93 pixels inside 10-pixel padding on
			' every side.
			Dim sections As New System.Collections.Generic.List(Of ViewSection) From {
				New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
			}

			' header
			sections(0).AddViewColumn(New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			' The title takes the remaining width, while the user-info label to its right keeps a
			' fixed 300 pixels.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
				.WidthSizeType = SizeType.Absolute,
				.Width = 300
			})
			' ViewRows indexes follow insertion order, so adding or reordering rows means shifting
			' the indexes used on later lines.
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The empty cell leaves the third header row blank as a 29-pixel gap.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

			' content
			sections.Add(New ViewSection())
			sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			' Registers the grid panel under "Grid", the name Initialise uses to select it.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
					New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
				}
			})

			Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
			Dim sections As New System.Collections.Generic.List(Of ViewSection) From {
				New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
			}

			' grid
			sections(0).AddViewColumn(New ViewColumn With {
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(10, 10, 10, 10)
			})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' The 6-pixel bottom padding keeps the grid off the button row below.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.Grid,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

			' buttons
			sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
			sections(1).AddViewColumn(New ViewColumn())
			sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
			' An empty cell comes before the two fixed 100-pixel button cells.
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.GridCancelButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 0, 10, 0)
			})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.GridSaveButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 0, 10, 0)
			})

			' With AutoScroll on, a panel smaller than 1150 by 240 pixels scrolls rather than
			' shrinking its contents further.
			Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {
				.AutoScrollMinSize = New Size(1150, 240),
				.AutoScroll = True
			}
		End Function

	End Class
End Namespace
