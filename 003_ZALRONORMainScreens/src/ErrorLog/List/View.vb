' Lays out an error log list screen by nesting sections, columns, rows and cells, placing controls
' that all come from the Configuration's fields. CreateScreen builds a fixed-height header band
' above a body section of three columns: an expanded filter column, a collapsed filter column that
' starts at zero width, and a content column holding a tab dock. GetFilterPanel and GetGridPanel
' build the inner panels that CreateScreen places. CreateScreen also registers the grid panel as
' the tab "Grid", which Initialise then selects, so calling Initialise first would look for a tab
' this class has not yet added.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace ErrorLog.List
	Public Class View

		''' <summary>
		''' Supplied by the caller and kept for the life of the view; every control this class
		''' places is read from its Fields, so the view positions controls but never creates them.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' The tab name must match the one used with AddTabToTabDock in CreateScreen.
		''' </summary>
		Public Sub Initialise()
			_cfg.fields.Tabs.SelectTab("Grid")
		End Sub

		''' <summary>
		''' Builds the whole screen tree and wraps it in a LayoutPanel with Id SCREEN_PANEL; each
		''' call builds fresh filter and grid panels and adds another "Grid" tab.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			Dim viewSections As New List(Of ViewSection)

			' Header band of 118 pixels; its three rows below take 32 + 32 + 29 = 93 of it.
			viewSections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118})
			viewSections(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
			' With the title at 100 percent and the user info fixed at 300, width changes land on
			' the title cell only.
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
			' Empty cell that makes the third header row a 29 pixel spacer.
			viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)


			' Body section with no size set, so its height follows ViewSection's defaults.
			viewSections.Add(New ViewSection)

			' ViewColumns(0) of the body, 215 pixels wide, holding the full filter UI.
			viewSections(1).AddViewColumn(New ViewColumn With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})


			' Title row: the label cell has no width set, the collapse button is fixed at 30.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

			' The only filter column row without a fixed height; it holds the scrolling list of
			' filter inputs from GetFilterPanel.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

			' Clear and Filter buttons separated by a fixed 10 pixel empty cell.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

			viewSections(1).AddViewColumn(New ViewColumn With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

			' Expand button fixed at 30 with an empty filler cell beside it.
			viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell}})
			' A 36 by 100 cell for the label shown in the collapsed column.
			viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

			viewSections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})

			' Adds the grid panel to the tab dock under "Grid", the name Initialise later selects.
			_cfg.fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			' The content column is ViewColumns(2); its single cell hosts the tab dock itself, not
			' the grid directly.
			viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.Tabs.TabDock}}})

			Return New LayoutPanel(viewSections) With {.Id = SCREEN_PANEL}

		End Function

		''' <summary>
		''' One section, column, row and cell, each at 100 percent, so the grid fills the panel
		''' apart from a 10 pixel padding and a 6 pixel gap below it.
		''' </summary>
		Private Function GetGridPanel() As Panel

			Dim viewSections As New List(Of ViewSection)

			viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
			viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' With AutoScroll on and a minimum of 935 by 200, the grid area scrolls instead of
			' shrinking below that size.
			Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

		End Function

		''' <summary>
		''' Each filter is a group of three fixed rows: label 23, input 29, spacer 12, which is 64
		''' per group. Nine such groups give 576, and the checkbox row of 29 plus its spacer of 12
		''' brings the total to 617, the number passed to the Panel constructor, so adding, removing
		''' or resizing a row means updating that number to match.
		''' </summary>
		Private Function GetFilterPanel() As Panel

			Dim viewSections As New List(Of ViewSection)

			' Gives 20 pixels of space above the first filter label.
			viewSections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

			' Right padding of 5 inside the filter list.
			viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

			' First filter group: error type combo box.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.ErrorTypeIDFilterComboBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.ErrorTypeIDFilterComboBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


			' Error number filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.ErrorNoFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.ErrorNoFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


			' User name filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.UserNameFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.UserNameFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Web user name filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.WebUserNameFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.WebUserNameFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Major version filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.MajorVersionFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.MajorVersionFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Minor version filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.MinorVersionFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.MinorVersionFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Start date filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DateFromFilterDatePicker_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DateFromFilterDatePicker}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' End date filter group.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DateToFilterDatePicker_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DateToFilterDatePicker}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Unlike the other filters, the checkbox shares one 29 pixel row with its label, with
			' the checkbox fixed at 13 wide and the label taking the remaining width.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.IsErrorFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.fields.IsErrorFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' Last label and input group, for the search text.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DBSearchTextFilterTextBox_Label}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.fields.DBSearchTextFilterTextBox}}})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


			' A final row with no height given, added after the last spacer and counted in none of
			' the 617.
			viewSections(0).ViewColumns(0).AddRow()

			Return New Panel(viewSections, 617)

		End Function

	End Class
End Namespace
