' Builds the stock list screen by nesting layout sections, columns, rows and cells around controls
' taken from the Configuration's Fields. CreateScreen assembles a fixed-height header and a body
' with three columns: an expanded filter column, a collapsed filter column and a content column
' that hosts the tab dock. CreateScreen also adds the Grid tab, which Initialise later selects, so
' CreateScreen has to run before Initialise. Private helpers build the grid, filter and report
' panels from the same Fields. DisplayReportReportPanel adds a Report tab on demand.
Namespace Stock_Manage.List
	Public Class View

		''' <summary>
		''' Single source of every control and of the tab dock placed by this class. It is read each
		''' time a layout is built, so its Fields must already hold the controls when CreateScreen
		''' or DisplayReportReportPanel runs.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Only keeps the configuration; no controls or layout are created until CreateScreen is
		''' called.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' The Grid tab is added to the dock only inside CreateScreen, so this selection depends on
		''' the screen having been created first.
		''' </summary>
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		''' <summary>
		''' Builds a new report panel on every call and hands it to the tab dock under the name
		''' Report.
		''' </summary>
		Public Sub DisplayReportReportPanel()
			_cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
		End Sub

		''' <summary>
		''' Every layout part below is reached by position. The Item, ViewColumns and ViewRows
		''' indexes follow the order in which sections, columns and rows were added, so inserting or
		''' reordering one add shifts every later index in this With block.
		''' </summary>
		Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
			' The header section is fixed at 118 high. Its three rows take 32, 32 and 29, which is
			' 93, and the column adds 10 top and 10 bottom padding, for 113 in all.
			viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
			With viewSections
				.Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
				' add some rows to the header 
				' row 1
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
				.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
				.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
				' row 2
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
				.Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
				' row 3
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
				' buttons
				.Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AddStock_AddButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
				' An empty cell follows the 160-wide Add button, which keeps 10 of right padding
				' before it.
				.Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)


				' Unlike the header's absolute 118, the body section is added with no size
				' settings.
				.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
				' The expanded filter column is fixed at 215 wide. It gets four rows in order: a
				' 41-high title bar with the label and a 30-wide collapse button, the filter
				' panel, a 22-high validation label and a 39-high button bar.
				.Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
				.Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})
				' Unlike the fixed rows around it, this row holding the filter panel is given no
				' size, only the FILTER_PANEL id.
				.Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetFilterPanel()}}})
				.Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
				' The Clear and Filter buttons are separated by an empty 10-wide cell. The 5 left
				' and 10 right row padding insets the pair.
				.Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10}, New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})
				' The collapsed filter column starts with an absolute width of 0, so at first only
				' the expanded column takes space. It holds a 41-high row with a 30-wide expand
				' button and a 100-high row with a 36-wide collapsed label.
				.Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
				.Item(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}, New RalnoRo.WinForms.Layout.Views.ViewCell}})
				.Item(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})
				' The content column becomes ViewColumns(2) of this section and is given no width
				' setting. Its only row holds the tab dock.
				.Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
				' The Grid tab is put into the dock before the dock control itself is placed in
				' the content column's row on the next line.
				_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
				.Item(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
			End With

			' Wraps both sections, header first and body second, in the outer layout panel tagged
			' with the SCREEN_PANEL id.
			Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' The grid fills one section, one column, one row and one cell, each sized at 100 percent.
		''' It has 10 padding on every side of the column and 6 more under the grid cell.
		''' </summary>
		Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
			viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
			With viewSections
				.Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
				.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			End With

			' Assigning to the function name sets the return value. AutoScroll is on with a
			' minimum scroll size of 935 by 200.
			GetGridPanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

		End Function

		''' <summary>
		''' Four filters are stacked in order: location, product type, product and search text. Each
		''' filter is a 23-high label row, a 29-high input row and a 12-high spacer row, all in one
		''' column.
		''' </summary>
		Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
			' The 20 top padding on the section pushes the first filter label down from the
			' panel's top edge.
			viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
			With viewSections
				'' Location filter
				.Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})	' padding for the scroll bar
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockLocationIDFilterComboBox_Label}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockLocationIDFilterComboBox}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

				'' Product Type filter
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

				'' Product filter
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

				'' Search text filter
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
				.Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

				' Add some space at the bottom of the filters
				.Item(0).ViewColumns(0).AddRow()
			End With
			
			' The 256 passed here equals the sum of the fixed filter rows: 4 × (23 + 29 + 12) = 4
			' × 64 = 256. The trailing unsized row and the section's padding are not part of that
			' sum.
			GetFilterPanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, 256)

		End Function

		''' <summary>
		''' Builds one section, one column, one row and one cell. The cell receives the report
		''' through its Report property rather than through Control, as the other panels do.
		''' </summary>
		Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {New RalnoRo.WinForms.Layout.Views.ViewSection}
			viewSections.Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
			With viewSections.Item(0).ViewColumns(0)
				' The row and its cell are given no size settings, unlike the percent-sized cell
				' in GetGridPanel.
				.AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Report = _cfg.Fields.Report_TabReport}}})
			End With

			Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections)

		End Function

	End Class

End Namespace
