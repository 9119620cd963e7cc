' Builds the Job list screen as a nested layout of sections, columns, rows and cells from the
' RalnoRo layout classes, placing controls that all come from the Configuration passed to the
' constructor. CreateScreen assembles the whole screen: a fixed-height header band, then a body
' with an expanded filter column, a collapsed filter column and a content column that holds the
' tab dock. Private helpers build the filter form and the grid page, and the grid page is
' registered as the "Grid" tab while the screen is being built. Initialise selects that tab, so it
' depends on CreateScreen having run first. DisplayReportReportPanel adds a further "Report" tab
' whose content is built when it is called.
Namespace Job.List
Public Class View
	''' <summary>
	''' The view's only state. Its Fields object supplies every label, input, button, the grid, the
	''' report and the tab dock, so the view arranges controls and builds its own panels but creates
	''' none of those controls.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' The configuration is kept as given, and every other method reads through it, so it must
	''' already carry its Fields before any of them runs.
	''' </summary>
	Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Switches the tab dock to the page named "Grid". That page exists only after CreateScreen has
	''' added it, so call this after building the screen.
	''' </summary>
	Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub

	''' <summary>
	''' Each call builds a fresh report page through GetReportReportPanel and adds it to the tab
	''' dock under the name "Report".
	''' </summary>
	Sub DisplayReportReportPanel()
		_cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
	End Sub

	''' <summary>
	''' Returns the root layout for the screen. Section 0 is the header band and section 1 the body.
	''' Columns and rows are reached by index in the order they were added: body ViewColumns(0) is
	''' the expanded filter, ViewColumns(1) the collapsed filter and ViewColumns(2) the content
	''' area. Reordering the Add calls changes what every index below refers to.
	''' </summary>
	Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		' The header section has a fixed height of 118. Its three rows total 32 + 32 + 29 = 93,
		' and the column padding adds 10 above and 10 below, giving 113, so the rows fit with 5 to
		' spare. Making any row more than 5 taller needs a taller section.
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			New RalnoRo.WinForms.Layout.Views.ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 118
			}
		}
		' The header column takes the application colours from MAINFORMSV and a padding of 10 on
		' every side. The Id constant tags it as the header panel.
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor,
			.ForeColor = MAINFORMSV.ForeColor,
			.Padding = New Padding(10, 10, 10, 10)
		})
		' Row 0 of the header is a fixed 32-high strip shared by the title and the user info
		' label.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
			.Control = Me._cfg.Fields.HeaderPanelTitleLabel,
			.WidthSizeType = SizeType.Percent,
			.Width = 100
		})
		' The user info label keeps a fixed width of 300 next to the percent-sized title cell, so
		' it holds its width while the title cell is sized by percent.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
			.Control = Me._cfg.Fields.HeaderPanelUserInfoLabel,
			.WidthSizeType = SizeType.Absolute,
			.Width = 300
		})
		' Row 1 is also 32 high and holds only the subtitle, which is given the full percent
		' width.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
			.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
			.WidthSizeType = SizeType.Percent,
			.Width = 100
		})
		' Row 2 is 29 high and holds the add job button.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29
		})
		' Padding(0, 0, 10, 0) puts 10 on the right side only, so the button's 160-wide cell
		' leaves a 10 gap before the next cell.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
			.Control = Me._cfg.Fields.AddJobButton,
			.WidthSizeType = SizeType.Absolute,
			.Width = 160,
			.Padding = New Padding(0, 0, 10, 0)
		})
		' This second cell holds no control, so the part of the row after the button stays blank.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
		' The body section is created with no size settings, unlike the fixed 118-high header
		' above it.
		sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
		' The expanded filter column is 215 wide and uses the header colours, with padding of 5 on
		' the left and 10 at the bottom. It holds four rows in this order: title with collapse
		' button, the filter form, the validation label, and the clear and filter buttons.
		sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor,
			.ForeColor = MAINFORMSV.ForeColor,
			.WidthSizeType = SizeType.Absolute,
			.Width = 215,
			.Padding = New Padding(5, 0, 0, 10)
		})
		' The first row is 41 high. The title label takes a default-sized cell and the collapse
		' button a fixed 30. The row's right padding of 2 keeps the button off the column edge.
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.Padding = New Padding(0, 0, 2, 0),
			.HeightSizeType = SizeType.Absolute,
			.Height = 41,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelExpandedFilterLabel
				},
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelCollapseButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 30
				}
			}
		})
		' The filter form row carries its own Id and sets no height, unlike its fixed-height
		' neighbours of 41, 22 and 39. GetFilterPanel builds its content only here, once, when the
		' screen is created.
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me.GetFilterPanel()
				}
			}
		})
		' A 22-high row is reserved for the filter validation label, placed between the form and
		' the buttons.
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 22,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.Filter_ValidationLabel
				}
			}
		})
		' The button row is 39 high, with padding of 5 on the left and 10 on the right. Its middle
		' cell has no control and a fixed width of 10, which makes the gap between the clear
		' button and the filter button.
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.Padding = New Padding(5, 0, 10, 0),
			.HeightSizeType = SizeType.Absolute,
			.Height = 39,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelClearButton
				},
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.WidthSizeType = SizeType.Absolute,
					.Width = 10
				},
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelFilterButton
				}
			}
		})
		' The collapsed filter column starts at width 0, so at first only the 215-wide expanded
		' column is visible. It has its own Id and the same colours, so both filter states look
		' alike.
		sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor,
			.ForeColor = MAINFORMSV.ForeColor,
			.Padding = New Padding(5, 0, 2, 10),
			.WidthSizeType = SizeType.Absolute,
			.Width = 0
		})
		' This row is 41 high like the expanded column's title row, and both columns have zero top
		' padding, so the expand button sits at the same height as the collapse button. The
		' trailing cell holds no control.
		sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 41,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelExpandButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 30
				},
				New RalnoRo.WinForms.Layout.Views.ViewCell
			}
		})
		' A 100-high row gives the collapsed filter label a fixed cell 36 wide.
		sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 100,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.FilterPanelCollapsedFilterLabel,
					.WidthSizeType = SizeType.Absolute,
					.Width = 36
				}
			}
		})
		' The content column is the third column in the body and sets no width. Its single row
		' holds the tab dock.
		sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
		})
		' The grid page is registered as the "Grid" tab before the tab dock is placed. This is the
		' tab Initialise later selects.
		Me._cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
		' The single cell places the dock itself, so every page added through AddTabToTabDock,
		' including the report page, shows inside this column.
		sections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.Tabs.TabDock
				}
			}
		})
		' The root panel wraps both sections and is tagged with the screen panel Id.
		Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {
			.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
		}
	End Function

	''' <summary>
	''' Builds the content of the "Grid" tab. Its one section, column, row and cell are each sized
	''' at 100 percent, so the grid alone fills the page inside a padding of 10, with an extra 6 at
	''' its bottom from the cell padding.
	''' </summary>
	Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			New RalnoRo.WinForms.Layout.Views.ViewSection With {
				.HeightSizeType = SizeType.Percent,
				.Height = 100
			}
		}
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(10, 10, 10, 10)
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Percent,
			.Height = 100
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
			.Control = Me._cfg.Fields.Grid,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})
		' With AutoScroll on and an AutoScrollMinSize of 935 by 200, in the WinForms meaning of
		' these properties, a page smaller than that shows scroll bars instead of squeezing the
		' grid further. For example, a 700-wide tab area scrolls horizontally over the remaining
		' 235.
		Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {
			.AutoScrollMinSize = New System.Drawing.Size(935, 200),
			.AutoScroll = True
		}
	End Function

	''' <summary>
	''' Builds the filter form as a single column of repeated groups: a 23-high label row, a 29-high
	''' input row and a 12-high spacer row. The section adds 20 at the top and the column adds 5 on
	''' the right, which keeps the inputs clear of the column edge.
	''' </summary>
	Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			New RalnoRo.WinForms.Layout.Views.ViewSection With {
				.Padding = New Padding(0, 20, 0, 0)
			}
		}
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
			.Padding = New Padding(0, 0, 5, 0)
		})
		' Every filter field follows the same three-row pattern, and there are seventeen fields.
		' The fixed rows therefore total 17 × (23 + 29 + 12) = 1088, before the top padding of 20.
		' When adding or removing a field, add or remove all three of its rows together so the
		' spacing stays even.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ClientIDFilterComboBox_Label
				}
			}
		})
		' Input rows are 29 high, 6 more than label rows. This gives combo boxes, text boxes and
		' date pickers room for their own height.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ClientIDFilterComboBox
				}
			}
		})
		' This spacer row has no cell. It only separates one field group from the next.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ClientContactIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ClientContactIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobNoFilterTextBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobNoFilterTextBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobByUIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobByUIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobStatusIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.JobStatusIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.QuoteIDFilterSelector_Label
				}
			}
		})
		' The quote selector shares its row with a fixed 28-wide button. The selector's right
		' padding of 3 separates the two, and the button's bottom padding of 6 keeps it shorter
		' than the 29-high row.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.QuoteIDFilterSelector,
					.Padding = New Padding(0, 0, 3, 0)
				},
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.QuoteIDFilterSelector_Button,
					.WidthSizeType = SizeType.Absolute,
					.Width = 28,
					.Padding = New Padding(0, 0, 0, 6)
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ChassisNoFilterTextBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ChassisNoFilterTextBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.PORefFilterTextBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.PORefFilterTextBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ProductionYearFilterTextBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.ProductionYearFilterTextBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CabTypeIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CabTypeIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.BuildTypeIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.BuildTypeIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.EndClientIDFilterComboBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.EndClientIDFilterComboBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		' The date filters come in from/to pairs, start date first and then completion date. Each
		' bound gets its own label row and picker row.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.StartDateFromFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.StartDateFromFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.StartDateToFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.StartDateToFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CompletionDateFromFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CompletionDateFromFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CompletionDateToFilterDatePicker_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.CompletionDateToFilterDatePicker
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 23,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.QuoteNoFilterTextBox_Label
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 29,
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Control = Me._cfg.Fields.QuoteNoFilterTextBox
				}
			}
		})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 12
		})
		' A final row is added with AddRow after the last spacer, closing the column. No settings
		' are given for it here.
		sections(0).ViewColumns(0).AddRow()
		Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 1094, Nothing)
	End Function

	''' <summary>
	''' Builds the content of the report tab. It has a single default section, column and row, and
	''' the only cell holds the report through the cell's Report property rather than Control.
	''' </summary>
	Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			New RalnoRo.WinForms.Layout.Views.ViewSection
		}
		' No sizes are set anywhere in this panel, so the section, column, row and cell all use
		' the layout classes' defaults.
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
			.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
					.Report = Me._cfg.Fields.Report_TabReport
				}
			}
		})
		Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
	End Function
End Class
End Namespace
