' Builds the WinForms layout for a job cost summary list screen out of nested sections, columns,
' rows and cells, placing controls read from a shared configuration's Fields. CreateScreen
' assembles the whole screen: a fixed header band on top, then an expanded filter column, a
' collapsed filter column of zero width and a content column holding a tab dock. While doing so it
' registers a "Grid" tab that wraps the grid. Initialise selects that tab by name, so CreateScreen
' has to run first. DisplayReportReportPanel adds a separate "Report" tab built on demand, and the
' private builders only wrap configuration controls in panels.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout

Namespace Job_CostSummary.List
	''' <summary>
	''' Owns no controls of its own; it only arranges the ones exposed by the configuration's
	''' Fields, plus the panels its private builders wrap them in.
	''' </summary>
	Public Class View

		''' <summary>
		''' Set once in the constructor and read by every method; the tabs, labels, combo boxes,
		''' date pickers, grid and report all come from its Fields.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Stores the configuration without checking it; a Nothing value would only surface later,
		''' when a method reads its Fields.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' Brings the "Grid" tab to the front. That tab is added only inside CreateScreen, so
		''' CreateScreen must be called before this.
		''' </summary>
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		''' <summary>
		''' Builds a fresh report panel on each call and adds it to the tab dock under the name
		''' "Report"; what a second call does with an existing "Report" tab is up to
		''' AddTabToTabDock.
		''' </summary>
		Public Sub DisplayReportReportPanel()
			_cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
		End Sub

		''' <summary>
		''' Returns the whole screen as one layout panel with two sections: a fixed 118-pixel header
		''' band, then a section with three columns side by side for expanded filters, collapsed
		''' filters and content. As a side effect it registers the "Grid" tab on the shared tab
		''' dock.
		''' </summary>
		Public Function CreateScreen() As Panels.LayoutPanel
			Dim sections = New List(Of Views.ViewSection) From {
					New Views.ViewSection With {.HeightSizeType = SizeType.Absolute,
			                            .Height = 118}
				}

			' The single header column carries the HEADER_PANEL Id and the application colours,
			' with 10 pixels of padding on every side inside the 118-pixel section.
			sections(0).AddViewColumn(New Views.ViewColumn With {
				        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				        .BackColor = MAINFORMSV.ApplicationColor,
				        .ForeColor = MAINFORMSV.ForeColor,
				        .Padding = New Padding(10, 10, 10, 10)
			        })

			' Rows are added in order and then reached by index, so ViewRows(0), (1) and (2) below
			' must follow the order of these AddViewRow calls; the three rows total 32 + 32 + 29 =
			' 93 pixels.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 32
			                                      })

			' Percent 100 beside an absolute 300 gives the title whatever width is left after the
			' 300-pixel user-info cell, in the usual SizeType sense; a 1,000-pixel row, for
			' example, leaves 700 for the title before padding.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {
				                                                                             .Control = _cfg.Fields.HeaderPanelTitleLabel,
				                                                                             .WidthSizeType = SizeType.Percent,
				                                                                             .Width = 100
			                                                                             })

			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {
				                                                                             .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
				                                                                             .WidthSizeType = SizeType.Absolute,
				                                                                             .Width = 300
			                                                                             })
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 32
			                                      })

			' The subtitle is the only cell in the second row, so it spans the full width.
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {
				                                                                             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				                                                                             .WidthSizeType = SizeType.Percent,
				                                                                             .Width = 100
			                                                                             })
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29
			                                      })

			' An empty cell keeps the 29-pixel third row in place with nothing drawn in it.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell())


			' The second section has no size set, so it takes the library's default sizing for the
			' space under the header.
			sections.Add(New Views.ViewSection())

			' Expanded filter column, fixed at 215 pixels wide; its 5-pixel left and 10-pixel
			' bottom padding keep the filter controls off the edges.
			sections(1).AddViewColumn(New Views.ViewColumn With {
				                          .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
				                          .BackColor = MAINFORMSV.ApplicationColor,
				                          .ForeColor = MAINFORMSV.ForeColor,
				                          .WidthSizeType = SizeType.Absolute,
				                          .Width = 215,
				                          .Padding = New Padding(5, 0, 0, 10)
			                          })

			' Top row: the heading label cell has no size set and sits beside the 30-pixel
			' collapse button; the row's 2-pixel right padding keeps that button off the column
			' edge.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .Padding = New Padding(0, 0, 2, 0),
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 41,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
					                                      },
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelCollapseButton,
						                                      .WidthSizeType = SizeType.Absolute,
						                                      .Width = 30
					                                      }
				                                      }
			                                      })
			' The only row in this column with no height set, and the one carrying the
			' FILTER_PANEL Id; GetFilterPanel is called here, so the filter controls are laid out
			' again every time CreateScreen runs.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = GetFilterPanel()
					                                      }
				                                      }
			                                      })
			' Reserves a fixed 22 pixels below the filters for the validation label, whether or
			' not it shows any text.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 22,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.Filter_ValidationLabel
					                                      }
				                                      }
			                                      })
			' Clear and Filter buttons with an absolute 10-pixel empty cell between them; neither
			' button cell sets a size, so they share the rest of the row under the library's
			' default sizing.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .Padding = New Padding(5, 0, 10, 0),
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 39,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelClearButton
					                                      },
					                                      New Views.ViewCell With {
						                                      .WidthSizeType = SizeType.Absolute,
						                                      .Width = 10
					                                      },
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelFilterButton
					                                      }
				                                      }
			                                      })


			' Collapsed filter column starts at an absolute width of 0, so at first only the
			' expanded filters and the content take up width; it has its own Id, separate from
			' EXPANDED_FILTER_PANEL.
			sections(1).AddViewColumn(New Views.ViewColumn With {
				                          .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
				                          .BackColor = MAINFORMSV.ApplicationColor,
				                          .ForeColor = MAINFORMSV.ForeColor,
				                          .Padding = New Padding(5, 0, 2, 10),
				                          .WidthSizeType = SizeType.Absolute,
				                          .Width = 0
			                          })

			' Expand button in a 30-pixel cell, followed by an empty cell that fills the rest of
			' the row.
			sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 41,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelExpandButton,
						                                      .WidthSizeType = SizeType.Absolute,
						                                      .Width = 30
					                                      },
					                                      New Views.ViewCell()
				                                      }
			                                      })

			' A 100-pixel-high row whose 36-pixel-wide cell holds the collapsed filter label.
			sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 100,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
						                                      .WidthSizeType = SizeType.Absolute,
						                                      .Width = 36
					                                      }
				                                      }
			                                      })

			' Third column carries CONTENT_PANEL and is the only column of this section without a
			' fixed width.
			sections(1).AddViewColumn(New Views.ViewColumn With {
				                          .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
			                          })

			' The "Grid" tab is added to the dock before the dock itself is placed in the content
			' row. This is the only place the grid tab is created, and Initialise later selects it
			' by that same name.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			' The tab dock is the single control of the content column, so the grid tab and any
			' later report tab both show there.
			sections(1).ViewColumns(2).AddViewRow(New Views.ViewRow With {
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.Tabs.TabDock
					                                      }
				                                      }
			                                      })

			' The outer panel gets SCREEN_PANEL as its Id.
			Return New Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
		End Function

        ''' <summary>
        ''' Wraps the grid in one full-size cell: section, column, row and cell are all set to 100
        ''' percent, with 10 pixels of padding around the column and 6 more under the grid.
        ''' </summary>
        Private Function GetGridPanel() As Panels.Panel
            Dim sections = New List(Of Views.ViewSection) From {
				New Views.ViewSection With {.HeightSizeType = SizeType.Percent,
				                            .Height = 100}
			}

            sections(0).AddViewColumn(New Views.ViewColumn With {
			                          .WidthSizeType = SizeType.Percent,
			                          .Width = 100,
			                          .Padding = New Padding(10, 10, 10, 10)
            })

            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                             })

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {
				                          .Control = _cfg.Fields.Grid,
				                          .WidthSizeType = SizeType.Percent,
				                          .Width = 100,
				                    .Padding = New Padding(0, 0, 0, 6)
			                          })

            ' A 935 by 200 minimum with AutoScroll on: a visible area narrower than 935 or shorter
            ' than 200 pixels scrolls instead of squeezing the grid, so a 700-pixel-wide panel
            ' scrolls sideways by 235 pixels.
            Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

		''' <summary>
		''' Lays out the six filters as one column of fixed rows. Each filter gets a 23-pixel label
		''' row, a 29-pixel control row and a 12-pixel gap, in this order: client, job status, start
		''' date from, start date to, completion date from, completion date to.
		''' </summary>
		Private Function GetFilterPanel() As Panels.Panel
			' The section's 20-pixel top padding separates the first label from the heading row
			' that sits above this panel in CreateScreen.
			Dim sections = New List(Of Views.ViewSection) From {
					New Views.ViewSection With {
						.Padding = New Padding(0, 20, 0, 0)
					}
				}

			' A 5-pixel right padding keeps the combo boxes and pickers off the column edge.
			sections(0).AddViewColumn(New Views.ViewColumn With {
				        .Padding = New Padding(0, 0, 5, 0)
			        })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.ClientIDFilterComboBox_Label
					                                      }
				                                      }
			                                      })


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.ClientIDFilterComboBox
					                                      }
				                                      }
			                                      })

			' Each 12-pixel empty row is a spacer between filter groups. Removing one moves every
			' later group up and no longer matches the 384 passed at the end.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobStatusIDFilterComboBox_Label
					                                      }
				                                      }
			                                      })


			' Same label, control and spacer pattern as the client filter, here for job status.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobStatusIDFilterComboBox
					                                      }
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })

			' The four date-picker groups below repeat the pattern, with from and to pickers kept
			' as separate groups rather than sharing a row.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobStartDateFromFilterDatePicker_Label
					                                      }
				                                      }
			                                      })


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobStartDateFromFilterDatePicker
					                                      }
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {.Control = _cfg.Fields.JobStartDateToFilterDatePicker_Label}
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {.Control = _cfg.Fields.JobStartDateToFilterDatePicker}
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobCompletionDateFromFilterDatePicker_Label
					                                      }
				                                      }
			                                      })


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Control = _cfg.Fields.JobCompletionDateFromFilterDatePicker
					                                      }
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 23,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {.Control = _cfg.Fields.JobCompletionDateToFilterDatePicker_Label}
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 29,
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {.Control = _cfg.Fields.JobCompletionDateToFilterDatePicker}
				                                      }
			                                      })

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {
				                                      .HeightSizeType = SizeType.Absolute,
				                                      .Height = 12
			                                      })


			' A final row added through AddRow, outside the 64-pixel pattern, closes the column
			' after the last spacer.
			sections(0).ViewColumns(0).AddRow()

			' 384 equals the fixed rows above: 6 groups × (23 + 29 + 12) = 6 × 64 = 384 pixels,
			' not counting the 20-pixel top padding or the final AddRow row. Adding or removing a
			' filter group changes that sum by 64.
			Return New Panels.Panel(sections, 384)
		End Function


		''' <summary>
		''' Builds a one-cell panel for the report. The cell sets Report rather than Control, and it
		''' is the only cell in this class that does so. DisplayReportReportPanel calls this each
		''' time, so every call wraps the configuration's report in a new panel.
		''' </summary>
		Private Function GetReportReportPanel() As Panels.Panel
			Dim sections = New List(Of Views.ViewSection) From {
					New Views.ViewSection()
				}

			sections(0).AddViewColumn(New Views.ViewColumn())

			' The section, column and row take their defaults, so the single report cell is sized
			' by the library alone.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {
				                                      .ViewCells = New List(Of Views.ViewCell) From {
					                                      New Views.ViewCell With {
						                                      .Report = _cfg.Fields.Report_TabReport
					                                      }
				                                      }
			                                      })

			Return New Panels.Panel(sections)
		End Function


	End Class
End Namespace
