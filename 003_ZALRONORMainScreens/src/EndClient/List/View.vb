' Builds the WinForms layout for the end-client list screen from nested sections, columns, rows
' and cells, filling them with controls taken from the shared configuration's Fields. CreateScreen
' stacks a fixed-height header above a content area that holds the tab dock. While doing so it
' registers the grid page built by GetGridPanel as the "Grid" tab. Initialise later selects that
' tab by the same name, so CreateScreen must have run first.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Structures
Imports ViewConstants = RalnoRo.WinForms.Constants.View

Namespace EndClient.List

	''' <summary>
	''' File Generated on 11/07/2023
	''' </summary>
	Public Class View
		''' <summary>
		''' Shared screen configuration; every control placed in the layout comes from its Fields.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' Setup Screen
		''' </summary>
		Sub Initialise()
			' Select default tab - Root Tab Dock
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		''' <summary>
		''' Creates Main View for screen
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			' Define Sections
			Dim sections As New List(Of ViewSection)

			' Header Section (Fixed Height 118)
			sections.Add(New ViewSection With {
			   .HeightSizeType = SizeType.Absolute,
			   .Height = 118
			   })
			' The three header rows below add up to 32 + 32 + 29 = 93 pixels; with 10 pixels of
			' padding above and below that is 113, which fits inside the 118-pixel section.
			sections(0).AddViewColumn(New ViewColumn With {
			   .Id = ViewConstants.HEADER_PANEL,
			   .BackColor = MAINFORMSV.ApplicationColor,
			   .ForeColor = MAINFORMSV.ForeColor,
			   .Padding = New Padding(10, 10, 10, 10)
			   })

			' Row 1 = Main Header Title (Fixed Height = 32)
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			   .HeightSizeType = SizeType.Absolute,
			   .Height = 32
			   })

			' Title Column
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New ViewCell With {
					.Control = _cfg.Fields.HeaderPanelTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100
				})

			' User Info Column (Fixed Width = 300)
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New ViewCell With {
					.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
					.WidthSizeType = SizeType.Absolute,
					.Width = 300
				})

			' Row 2 = Page Details (Fixed Height = 32)
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			   .HeightSizeType = SizeType.Absolute,
			   .Height = 32
			   })

			' SubTitle Column
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
				New ViewCell With {
					.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100
				})

			' Row 3 = Instructions (Fixed Height = 29)
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			   .HeightSizeType = SizeType.Absolute,
			   .Height = 29
			   })
			' The third row gets only an empty cell, so it reserves 29 pixels of header space
			' without showing a control.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

			' Add Content and Tab Dock Sections
			sections.Add(New ViewSection())
			' Unlike the 118-pixel header, the second section sets no size; it holds the tab dock
			' in a single row.
			sections(1).AddViewColumn(New ViewColumn() With {
			   .Id = ViewConstants.CONTENT_PANEL
			   })

			'Add View For Grid Tab
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			   .ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {
						.Control = _cfg.Fields.Tabs.TabDock
					}
				}
			})


			' Both sections are wrapped in one layout panel tagged with the screen-panel id.
			Return New LayoutPanel(sections) With {.Id = ViewConstants.SCREEN_PANEL}


		End Function

		''' <summary>
		''' Creates Page View for pane - Grid
		''' </summary>
		Private Function GetGridPanel() As Panel
			' Define Sections
			Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {
					.HeightSizeType = SizeType.Percent,
					.Height = 100
				}
			}

			' Page Column 
			sections(0).AddViewColumn(New ViewColumn With {
			   .WidthSizeType = SizeType.Percent,
			   .Width = 100,
			   .Padding = New Padding(10, 10, 10, 10)
			   })
			sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			   .HeightSizeType = SizeType.Percent,
			   .Height = 100
			   })
			' The grid fills the full-height row and full width, and its 6-pixel bottom padding
			' separates it from the button strip below.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
			  .Control = _cfg.Fields.Grid,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			  })

			' Buttons Section (Fixed Height = 35)
			sections.Add(New ViewSection() With {
				 .HeightSizeType = SizeType.Absolute,
				 .Height = 35
			})
			' The 35-pixel buttons section holds a single 30-pixel row.
			sections(1).AddViewColumn(New ViewColumn())
			sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 30
			})

			' Cells are added in order: an empty cell first, then Cancel, then Save, each button
			' 100 pixels wide with 10 pixels of right padding.
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New ViewCell() With {
					.Control = _cfg.Fields.GridCancelButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 100,
					.Padding = New Padding(0, 0, 10, 0)
				})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New ViewCell() With {
					.Control = _cfg.Fields.GridSaveButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 100,
					.Padding = New Padding(0, 0, 10, 0)
				})

			' Auto-scroll is on with a minimum scroll area of 1150 by 240 pixels.
			Return New Panel(sections) With {
				.AutoScrollMinSize = New Size(1150, 240),
				.AutoScroll = True
			}

		End Function

	End Class

End Namespace
