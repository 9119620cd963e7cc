' Builds the product-selection list screen as nested sections, columns, rows and cells, filling
' every cell's control from the Fields of the Configuration it is given. CreateScreen puts a
' fixed-height header above a body section. The body holds three columns: an expanded filter
' column, a collapsed filter column that starts at zero width, and a content column that hosts the
' tab dock. CreateScreen also adds the "Grid" tab to that dock, so Initialise, which selects the
' tab by that name, must run after it. DisplayReportReportPanel later adds a "Report" tab that is
' built when it is called.
Imports ZALRONOR.Main.Screens.ProductSelection.List
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace ProductSelection.List
    Public Class View
        ''' <summary>
        ''' Held for the view's lifetime; every builder method takes its controls from _cfg.Fields,
        ''' so the layout places those same control instances rather than new ones.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by name; the "Grid" tab exists only once CreateScreen has called
        ''' AddTabToTabDock with that name.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Each call builds a fresh report panel through GetReportReportPanel before handing it to
        ''' the tab dock.
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
        End Sub

        ''' <summary>
        ''' The root layout has two sections: index 0 is the header and index 1 is the body. Later
        ''' steps reach the columns and rows by position, such as ViewColumns(2) or ViewRows(1), so
        ''' the order of the Add calls fixes those indexes.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim viewSections As New List(Of ViewSection)

            ' The header's three rows are 32, 32 and 29 high, which sums to 93. With the column's
            ' top and bottom padding of 10 each, that makes 113 within this 118.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            ' The title takes 100 percent of the width, while the user-info cell beside it is a
            ' fixed 300, so resizing changes only the title's share.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' The add button is fixed at 160 wide, with 10 of right padding. The cell added after
            ' it holds no control.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddProductSelectionButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The body section sets no height, so it takes ViewSection's default sizing.
            viewSections.Add(New ViewSection())
            ' The expanded filter column is fixed at 215 wide. Its rows run top to bottom: a
            ' header with the collapse button, the filter fields, a validation message and the
            ' action buttons.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                       .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                        },
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelCollapseButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        }
                    }
                })
            ' This row sets no height, unlike its neighbours. It carries the FILTER_PANEL Id and
            ' holds the panel built by GetFilterPanel.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = GetFilterPanel()
                    }
                }
            })
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                    }
                }
            })
            ' The empty cell fixed at 10 wide acts as a gap between the clear and filter buttons.
            ' It has to stay between them in the list to keep that spacing.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Padding = New Padding(5, 0, 10, 0),
                .HeightSizeType = SizeType.Absolute,
                .Height = 39,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = _cfg.Fields.FilterPanelClearButton
                    },
                    New ViewCell() With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 10
                    },
                    New ViewCell() With {
                        .Control = _cfg.Fields.FilterPanelFilterButton
                    }
                }
            })

            ' The collapsed column is added at width 0, so at first only the expanded column takes
            ' horizontal space. Its own cells still define an expand button that is 30 wide and a
            ' label that is 36 wide.
            viewSections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0
            })
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 41,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell() With {
                                                            .Control = _cfg.Fields.FilterPanelExpandButton,
                                                            .WidthSizeType = SizeType.Absolute,
                                                            .Width = 30
                                                        },
                                                        New ViewCell()
                                                    }
                                                    })
            ' The row is 100 high, but the collapsed label inside it is only 36 wide.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 100,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                     New ViewCell() With {
                                                         .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                         .WidthSizeType = SizeType.Absolute,
                                                         .Width = 36
                                                     }
                                                 }
                                                 })

            ' This is the third column in the body, index 2. It sets no width, so ViewColumn's
            ' default sizing applies.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})


            ' The Grid tab is added to the dock before the dock is placed in the content cell
            ' below. This is also what gives Initialise's SelectTab("Grid") a tab to find.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            Return New LayoutPanel(viewSections) With {
              .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Builds a single full-size cell for the grid, at 100 percent of both height and width.
        ''' The bottom padding of 6 keeps the grid off the panel's lower edge.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim viewSections As New List(Of ViewSection)

            viewSections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)})
            Dim gridPanel = New Panel(viewSections)
            ' Sets a minimum scroll area of 935 by 200, and AutoScroll is switched on just after.
            ' Together these let the panel scroll instead of squeezing the grid below that size.
            gridPanel.AutoScrollMinSize = New Size(935, 200)
            gridPanel.AutoScroll = True
            Return gridPanel
        End Function

        ''' <summary>
        ''' Stacks the search text box and the active check box, each under or beside its label.
        ''' Spacer rows of 12 separate them. With the section's top padding of 20, the fixed rows
        ''' add up to 20 + 23 + 29 + 12 + 29 + 12 = 125.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim viewSections As New List(Of ViewSection)

            viewSections.Add(New ViewSection With {
                                 .Padding = New Padding(0, 20, 0, 0)
                                 })
            viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                        .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
                    }
                }
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                      .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.DBSearchTextFilterTextBox
                        }
                      }
                      })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The label cell sets no width, while the check box is fixed at 13.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                      .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.IsActiveFilterCheckBox_Label
                        },
                    New ViewCell() With {
                            .Control = _cfg.Fields.IsActiveFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                      }
                      })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' A final row is added through AddRow, with no arguments, after the fixed-height rows.
            viewSections(0).ViewColumns(0).AddRow()


            Return New Panel(viewSections, 146)
        End Function

        ''' <summary>
        ''' Has one section, one column and one row. Its single cell sets Report rather than
        ''' Control, passing the configured Report_TabReport.
        ''' </summary>
        Private Function GetReportReportPanel() As Panel
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection()
            }

            viewSections(0).AddViewColumn(New ViewColumn())

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                          .Report = _cfg.Fields.Report_TabReport
                      }
                  }
              })

            Return New Panel(viewSections)
        End Function

    End Class
End Namespace
