' Builds the timesheet list screen as a tree of sections, columns, rows and cells, filling cells
' with controls taken from the configuration's Fields object. CreateScreen stacks a fixed header
' band over a band with three side-by-side columns: an expanded filter column, a collapsed filter
' column and a content column. It embeds the filter panel from GetFilterPanel and registers the
' Grid tab built by GetGridPanel in the shared tab dock. The Grid tab is added only inside
' CreateScreen, so Initialise selects a tab that exists only once CreateScreen has run.
' DisplayReportReportPanel adds a Report tab later, on demand.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports ViewConstants = RalnoRo.WinForms.Constants.View

Namespace Timesheet.List
Public Class View
	''' <summary>
	''' Set once in the constructor and read by every builder method, so every control placed on the
	''' screen comes from this one Fields object.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Brings the Grid tab to the front; CreateScreen is the only place in this class that adds
	''' that tab.
	''' </summary>
	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub

	''' <summary>
	''' Each call builds a new report panel and passes it to AddTabToTabDock under the name
	''' "Report".
	''' </summary>
	Public Sub DisplayReportReportPanel()
		_cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
	End Sub

	Public Function CreateScreen() As LayoutPanel
		' create the contents of the current screen
		Dim sections As New List(Of ViewSection) From {
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute, .Height = 118
			}
		}

		' The header's three rows are 32 + 32 + 29 = 93 high, and its top and bottom padding add
		' 10 + 10, giving 113, which fits inside the section's fixed 118.
		sections(0).AddViewColumn(New ViewColumn With {
			.Id = ViewConstants.HEADER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		' The title takes 100 percent of what is left after the user-info cell claims its fixed
		' 300, which keeps the user info at the right edge.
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

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
			.WidthSizeType = SizeType.Percent,
			.Width = 100
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29
		})
		' An empty cell in a fixed 29-high row keeps space at the bottom of the header.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

		' The second section sets no height, unlike the header's fixed 118.
		sections.Add(New ViewSection())

		' The expanded filter column has a fixed width of 215. Its rows are 41, unsized, 22 and 39
		' high, so only the filter panel row has no fixed height.
		sections(1).AddViewColumn(New ViewColumn With {
			.Id = ViewConstants.EXPANDED_FILTER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)
		})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.Padding = New Padding(0, 0, 2, 0),
			.HeightSizeType = SizeType.Absolute, .Height = 41,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelExpandedFilterLabel
				},
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelCollapseButton,
					.WidthSizeType = SizeType.Absolute, .Width = 30
				}
			}
		})
		' This row carries its own Id and holds the panel from GetFilterPanel, whose fixed row
		' heights add up to 384.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.Id = ViewConstants.FILTER_PANEL,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = GetFilterPanel()
				}
			}
		})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 22,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.Filter_ValidationLabel
				}
			}
		})
		' A 10-wide empty cell separates the clear and filter buttons. The buttons' cells set no
		' width.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.Padding = New Padding(5, 0, 10, 0),
			.HeightSizeType = SizeType.Absolute, .Height = 39,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelClearButton
				},
				New ViewCell With {
					.WidthSizeType = SizeType.Absolute, .Width = 10
				},
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelFilterButton
				}
			}
		})

		' The collapsed column starts at width 0, so when the screen is first built it takes no
		' horizontal space beside the 215-wide expanded column.
		sections(1).AddViewColumn(New ViewColumn With {
			.Id = ViewConstants.COLLAPSED_FILTER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0
		})

		' The expand button gets a fixed 30 width, and an empty cell fills the rest of the row.
		sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 41,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelExpandButton,
					.WidthSizeType = SizeType.Absolute, .Width = 30
				},
				New ViewCell()
			}
		})
		' A 100-high row holds the collapsed filter label in a fixed 36-wide cell.
		sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 100,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36
				}
			}
		})

		' Columns are indexed in the order they are added: expanded is 0, collapsed is 1 and
		' content is 2. Inserting a column earlier would shift the ViewColumns(2) reference below.
		sections(1).AddViewColumn(New ViewColumn With {
			.Id = ViewConstants.CONTENT_PANEL
		})

		' add the grid tab
		_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

		' The dock is placed after the Grid tab has been added, so the dock already holds that tab
		' when it enters the layout.
		sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.Tabs.TabDock
				}
			}
		})

		' The whole screen is returned as one LayoutPanel tagged with the screen panel Id.
		Return New LayoutPanel(sections, Nothing) With {.Id = ViewConstants.SCREEN_PANEL}
	End Function

	''' <summary>
	''' The grid gets a section at 100 percent height. Below it sits a fixed 35-high section holding
	''' a 30-high button row.
	''' </summary>
	Private Function GetGridPanel() As Panel
		' create the grid output panel
		Dim sections As New List(Of ViewSection) From {
			New ViewSection With {
				.HeightSizeType = SizeType.Percent, .Height = 100
			}
		}

		sections(0).AddViewColumn(New ViewColumn With {
			.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Percent, .Height = 100
		})
		' The 6 units of bottom padding keep the grid off the button section.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)
		})

		sections.Add(New ViewSection With {
			.HeightSizeType = SizeType.Absolute, .Height = 35
		})
		sections(1).AddViewColumn(New ViewColumn())
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 30
		})
		' An empty leading cell with no width takes the free space, pushing Cancel and then Save,
		' each 100 wide with 10 right padding, to the right.
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)
		})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)
		})

		' AutoScroll with a 935 by 240 minimum makes the panel show scrollbars once its area
		' shrinks below that size instead of squeezing the grid and buttons.
		Return New Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
	End Function

	''' <summary>
	''' Six filters each use a 23-high label row, a 29-high input row and a 12-high gap row. That is
	''' 64 per filter, and 6 × 64 = 384, the value passed to Panel below. Adding or removing a
	''' filter changes that total.
	''' </summary>
	Private Function GetFilterPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
			New ViewSection With {
				.Padding = New Padding(0, 20, 0, 0)
			}
		}

		' The 5-unit right padding on the column stops the inputs from touching the collapse side
		' of the filter column.
		sections(0).AddViewColumn(New ViewColumn With {
			.Padding = New Padding(0, 0, 5, 0)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.TeamMemberUIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ClientIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ClientIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.JobIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.JobIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ItemTypeIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ItemTypeIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DateFromFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DateFromFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DateToFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DateToFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 12
		})
		' A final row with no size settings follows the fixed rows; it is not counted in the 384.
		sections(0).ViewColumns(0).AddRow()

		Return New Panel(sections, 384, Nothing)
	End Function

	''' <summary>
	''' The single cell is filled through its Report property rather than Control, hosting the
	''' Report_TabReport field across the whole panel.
	''' </summary>
	Private Function GetReportReportPanel() As Panel
		' create the screen layout
		Dim sections As New List(Of ViewSection) From {New ViewSection()}

		sections(0).AddViewColumn(New ViewColumn())
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {.Report = _cfg.Fields.Report_TabReport}
			}
		})

		Return New Panel(sections, Nothing, Nothing)
	End Function
End Class
End Namespace
