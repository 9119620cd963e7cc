' Builds the WinForms layout for a client list screen from nested ViewSection, ViewColumn, ViewRow
' and ViewCell objects, placing controls that all come from the Fields of the Configuration passed
' in. CreateScreen produces the whole screen: a fixed-height header band over a body of three
' columns holding an expanded filter panel, a collapsed filter strip and a tab dock. It also adds
' the Grid tab, so it must run before Initialise, which selects that tab by name.
' DisplayReportReportPanel later adds a Report tab to the same dock. The private Get methods each
' build one sub-panel that the public methods place in a cell or tab.
Namespace Client.List

    Public Class View

        ''' <summary>
        ''' Supplies every control, the report and the tab dock that the layouts place; this class
        ''' only arranges them into sections, columns, rows and cells.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the Grid tab by name; that tab exists only after CreateScreen has added it to
        ''' the dock.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub


        ''' <summary>
        ''' Builds a new report panel on each call and adds it to the existing dock under the name
        ''' Report; the screen layout built by CreateScreen is not rebuilt.
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
        End Sub

        ''' <summary>
        ''' Columns and rows are reached by hard-coded index, so each index depends on the order of
        ''' the AddViewColumn and AddViewRow calls before it, and inserting one shifts every later
        ''' index. Each size pairs a SizeType with a value: Absolute means pixels, Percent a share
        ''' of the available space.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The header section is 118 pixels high; its three rows take 32 + 32 + 29 = 93 pixels,
            ' and the column padding of 10 above and 10 below brings that to 113, leaving 5 spare.
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute, .Height = 118
                }
            }
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                               .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                               .BackColor = Main.MAINFORMSV.ApplicationColor,
                                               .ForeColor = Main.MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' First header row: the title cell takes 100 percent of what remains after the user
            ' info label, which is fixed at 300 pixels and added after it.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            views(0).ViewColumns(0).ViewRows(0) _
                .ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                   .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                   .WidthSizeType = SizeType.Percent, .Width = 100
                })


            views(0).ViewColumns(0).ViewRows(0) _
                .ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                   .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                    .WidthSizeType = SizeType.Absolute, .Width = 300
                 })

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            views(0).ViewColumns(0).ViewRows(1) _
                .ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                   .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                   .WidthSizeType = SizeType.Percent, .Width = 100
                })

            ' Third header row holds the add button in a fixed 160-pixel cell whose right padding
            ' of 10 keeps a gap before the next cell.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(2) _
                .ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                   .Control = _cfg.Fields.AddClientButton,
                                   .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)
                  })
            ' Empty cell soaks up the rest of the row so the button keeps its fixed width instead
            ' of stretching.
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            ' The body section gets three columns in this order: expanded filters at index 0,
            ' collapsed strip at index 1, content at index 2.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' viewSection2, viewSection and viewSection1 below all refer to this same views(1)
            ' object, so every column lands in the body section.
            Dim viewSection2 = views(1)
            viewSection2.AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                               .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                               .BackColor = Main.MAINFORMSV.ApplicationColor,
                                               .ForeColor = Main.MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41})
            ' Header row of the expanded column: the label takes whatever width is left after the
            ' 30-pixel collapse button.
            views(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                }

            ' This row has no height set and holds the panel from GetFilterPanel, which is built
            ' fresh each time CreateScreen runs.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL})
            views(1).ViewColumns(0).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel}
                }


            ' A 22-pixel row reserved for the filter validation label, between the filter fields
            ' and the buttons.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22})
            views(1).ViewColumns(0).ViewRows(2).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                }

            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39})
            ' Clear and Filter buttons share the row with a 10-pixel empty spacer cell between
            ' them; the row padding adds 5 pixels on the left and 10 on the right.
            views(1).ViewColumns(0).ViewRows(3).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                }

            Dim viewSection = views(1)
            ' The collapsed strip starts at width 0, so at first only the 215-pixel expanded
            ' column shows; it carries the expand button, mirroring the collapse button in the
            ' expanded column.
            viewSection.AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                               .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                               .BackColor = Main.MAINFORMSV.ApplicationColor,
                                               .ForeColor = Main.MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

            views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41})
            views(1).ViewColumns(1).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                        New RalnoRo.WinForms.Layout.Views.ViewCell
                    }

            views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100})
            ' The collapsed label sits in a 36-pixel wide cell inside a 100-pixel high row.
            views(1).ViewColumns(1).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                }

            Dim viewSection1 = views(1)
            viewSection1.AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                               .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })
            ' The Grid tab is added here, before the content column receives the dock below;
            ' Initialise depends on this tab existing.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

            views(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                                         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                        }
                                                         })

            ' The finished layout is tagged with the screen panel id and returned; the caller
            ' decides where to place it.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Fills the Grid tab: section, row and cell are all 100 percent, so the grid takes the
        ''' whole tab except 10 pixels of column padding per side and 6 more below the cell.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                               .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
                )

            ' With AutoScroll on, the panel shows scroll bars once the tab is narrower than 935 or
            ' shorter than 200 pixels, rather than shrinking the grid below that size.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Stacks the filter controls in one column: each field is a 23-pixel label row over a
        ''' 29-pixel input row followed by a 12-pixel empty spacer row. Rows are indexed 0 to 10 in
        ''' add order, which the ViewRows indices below rely on.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
            }

            'field 1
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            views(0).ViewColumns(0).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox_Label}
            }
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox}
                }
            ' Spacer row with no cells; it still occupies index 2, which is why the next label is
            ' ViewRows(3).
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            views(0).ViewColumns(0).ViewRows(3).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}
            }


            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(4).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}
                }
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The check box and its label share one 29-pixel row side by side, the box in a
            ' 13-pixel cell, so this field has no separate label row.
            views(0).ViewColumns(0).ViewRows(6).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                    }
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            views(0).ViewColumns(0).ViewRows(8).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}
                    }
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(9).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}
                    }
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' A final row with no height or cells follows the eleven fixed-height rows.
            views(0).ViewColumns(0).AddRow()

            ' 233 equals the sum of the eleven fixed row heights: three label, input and spacer
            ' groups of 23 + 29 + 12 = 64 give 192, plus 29 + 12 for the check box row. Nothing in
            ' code links the two, so a changed row height does not update this number.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(views, 233)
        End Function

        ''' <summary>
        ''' Builds a single-cell panel whose cell sets Report rather than Control, taking the report
        ''' object from Fields; each call returns a new panel around that same object.
        ''' </summary>
        Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection
            }

            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            views(0).ViewColumns(0) _
                  .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                              .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                  New RalnoRo.WinForms.Layout.Views.ViewCell With {.Report = _cfg.Fields.Report_TabReport}
                              }
                           })

            Return New RalnoRo.WinForms.Layout.Panels.Panel(views)
        End Function
    End Class

End Namespace
