' Builds the tabbed layout for a list screen with client, job and cost type filters, using
' section, column, row and cell descriptions from the RalnoRo layout library. Every cell is filled
' with controls taken from the shared configuration's Fields. CreateScreen assembles the whole
' screen: a fixed-height header band, then a band holding an expanded filter column, a zero-width
' collapsed filter column and a content column with the tab dock. While building, CreateScreen
' registers a Grid tab, which Initialise later selects by name, and DisplayReportReportPanel adds
' a Report tab on demand. The private Get…Panel functions each build one sub-panel that those
' methods place.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.TabControlDocking
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace Job_Cost.List
    Public Class View

        ''' <summary>
        ''' Supplies every control, the tab manager and the report placed on the screen. The
        ''' controls are read from Fields at the moment each panel is built, so whatever Fields
        ''' holds then is what ends up in the layout.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the Grid tab by its name. That tab is added to the dock by CreateScreen, so this
        ''' call depends on CreateScreen having run first.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Builds a fresh report panel through GetReportReportPanel on each call and adds it to the
        ''' tab dock under the name Report, beside the Grid tab that CreateScreen added.
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
        End Sub

        ''' <summary>
        ''' Returns the root layout as two stacked sections. Later steps reach parts by position,
        ''' such as ViewSections(1).ViewColumns(2) or ViewRows(2), so those indices hold only while
        ''' the AddViewColumn and AddViewRow calls stay in this order. Moving one call would put
        ''' cells into a different column or row.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header band has a fixed height of 118 and one padded column. Its three fixed
            ' rows (32, 32 and 29 high) hold the title and user info, then the subtitle, then an
            ' empty cell.
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }}
            viewSections(0).AddViewColumn(New ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                        })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                        })
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                })
            ' The user info label keeps a fixed width of 300 on the same row as the title, whose
            ' cell is sized by percent instead.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                        })
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                        })
            ' An empty cell keeps the third header row in place as 29 of spacing under the
            ' subtitle.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)
            ' The second section carries no size settings, so it is laid out by the ViewSection
            ' defaults below the fixed header.
            viewSections.Add(New ViewSection)
            ' Column 0 is the expanded filter column, 215 wide. It stacks a title row with a
            ' 30-wide collapse button, then the filter fields, a 22-high validation label row and
            ' a 39-high button row.
            viewSections(1).AddViewColumn(New ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 215,
                        .Padding = New Padding(5, 0, 0, 10)
                        })
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                    New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}
                    })

            ' This is the only row in the expanded column without a fixed height, so its size
            ' comes from the ViewRow defaults while the rows around it stay fixed.
            viewSections(1).ViewColumns(0).
                        AddViewRow(New ViewRow() With {
                        .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                        .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {.Control = GetFilterPanel()}
                        }
                        }
                    )

            viewSections(1).ViewColumns(0).
                        AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 22,
                        .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
                        }
                        })

            ' The 10-wide empty cell between the clear and filter buttons serves as a gap between
            ' them.
            viewSections(1).ViewColumns(0).
                AddViewRow(New ViewRow() With {
                            .Padding = New Padding(5, 0, 10, 0),
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 39,
                            .ViewCells = New List(Of ViewCell) From
                                {
                                    New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                    New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                    New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                }
                        })
            ' Column 1 is the collapsed filter column, and it starts at width 0, so on the first
            ' layout only the 215-wide expanded column takes space. It still holds a 30-wide
            ' expand button in a 41-high row and a 36-wide collapsed label in a 100-high row.
            viewSections(1).AddViewColumn(New ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(5, 0, 2, 10),
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 0
                        })
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 41,
                        .ViewCells = New List(Of ViewCell) From
                            {
                                New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                New ViewCell()
                                }
                        })
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                    }
            })
            ' Column 2 is the content column. With no width settings, it takes its size from the
            ' ViewColumn defaults alongside the two fixed-width filter columns.
            viewSections(1).AddViewColumn(New ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                        })

            ' The Grid tab is registered on the tab dock here, before the dock itself is placed in
            ' the content column below. Initialise later selects it by this name.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            viewSections(1).ViewColumns(2).
            AddViewRow(New ViewRow() With {
                            .ViewCells = New List(Of ViewCell) From
                                {
                                    New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                                }
                        })
            ' Nothing is passed as the LayoutPanel's second argument, and the root gets the screen
            ' panel id from the library constants.
            Return New LayoutPanel(viewSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function


        ''' <summary>
        ''' Builds a single full-size cell holding the grid: one section, one column and one row,
        ''' each at 100 percent, with 10 of padding round the column and 6 extra below the grid.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            Dim viewSections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }
            viewSections(0).AddViewColumn(New ViewColumn() With {
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(10, 10, 10, 10)
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.Grid,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
            })

            ' With AutoScroll on and a minimum scroll size of 935 by 200, a tab smaller than that
            ' scrolls instead of squeezing the grid below that size.
            Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Stacks three filter groups (client, job and cost type) under 20 of top padding. Each
        ''' group is a 23-high label row, a 29-high combo box row and a 12-high spacer row.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim viewSections As New List(Of ViewSection) From
                {
                    New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
                }
            viewSections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.JobIDFilterComboBox}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.CostTypeIDFilterComboBox_Label}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Control = _cfg.Fields.CostTypeIDFilterComboBox}
                        }
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' AddRow appends one more row after the fixed ones, below the last spacer.
            viewSections(0).ViewColumns(0).AddRow()
            ' The fixed rows add up to 3 × (23 + 29 + 12) = 192, the same figure passed here as
            ' the second Panel argument.
            Return New Panel(viewSections, 192)

        End Function

        ''' <summary>
        ''' Wraps the configured report in a one-cell panel. This cell sets Report, unlike the other
        ''' cells in this class, which set Control or nothing.
        ''' </summary>
        Private Function GetReportReportPanel() As Panel
            Dim viewSections = New List(Of ViewSection) From {New ViewSection()}
            viewSections(0).AddViewColumn(New ViewColumn())
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                {
                    .ViewCells = New List(Of ViewCell) From
                        {
                            New ViewCell() With {.Report = _cfg.Fields.Report_TabReport}
                        }
                })
            Return New Panel(viewSections)
        End Function
    End Class

End Namespace
