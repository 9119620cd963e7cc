' Builds the WinForms layout for the DBUser list screen from nested section, column, row and cell
' objects, placing controls that the shared Configuration's Fields supply. CreateScreen is the
' entry point. It lays out a fixed-height header and a body split into an expanded filter column,
' a zero-width collapsed filter column and a content column. On the way it calls GetFilterPanel
' and GetGridPanel and registers the Grid tab on the tab dock. Initialise then selects that Grid
' tab, and DisplayReportReportPanel adds a Report tab built by GetReportReportPanel. Every builder
' reaches its parts by list index, so the order of the Add calls fixes what each index refers to.
Namespace DBUser.List
#Region "View"
''' <summary>
''' Holds no state beyond the configuration; apart from the panels built by the private Get
''' functions, every control it arranges is read from _cfg.Fields rather than created here.
''' </summary>
Public Class View
    ''' <summary>
    ''' Set once in the constructor and read by every method. The constructor does not check it, so
    ''' a Nothing configuration fails only at first use.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the Grid tab by name. Within this class that tab is only added by CreateScreen, so
    ''' this relies on CreateScreen having run first.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Adds a tab named Report whose panel is built afresh by GetReportReportPanel on each call.
    ''' </summary>
    Public Sub DisplayReportReportPanel()
        _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
    End Sub

    ''' <summary>
    ''' Builds the whole screen as two sections: section 0 is the header and section 1 the body. The
    ''' body's columns are added in the order expanded filter, collapsed filter, content, so
    ''' ViewColumns(0), (1) and (2) refer to them in that order. Inserting any element earlier would
    ''' shift every later index used below.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        'Main View Layout
        Dim Views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The header height is absolute at 118, so it does not grow or shrink with the window.
        Views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 118
                  })
        ' The header's single column carries the HEADER_PANEL id and the application colours, with
        ' 10 padding on every side. Its three rows follow at heights 32, 32 and 29.
        Views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
               })
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 32
                  })
        ' In row 0 the title label is percent-sized while the user info label is pinned at 300
        ' wide, so only the title's width follows the screen width.
        Views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                         .Control = _cfg.Fields.HeaderPanelTitleLabel,
                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                         .Width = 100
                })
        Views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                         .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                         .WidthSizeType = Windows.Forms.SizeType.Absolute,
                         .Width = 300
                })
        ' Row 1 holds only the subtitle, sized at 100 percent.
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 32
                  })
        Views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                         .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                         .Width = 100
                })

        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                       .Height = 29
                  })
        ' Row 2 holds the add button at a fixed 160 width with 10 right padding. The cell added
        ' after it has no control and serves only as filler beside the button.
        Views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AddDBUserButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })
        Views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        ' The body section sets no height, unlike the header's absolute 118.
        Views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        ' The expanded filter column is 215 wide with 5 left padding, which leaves 210. That is
        ' the same width GetFilterPanel passes to its panel.
        Views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 215,
                        .Padding = New Windows.Forms.Padding(5, 0, 0, 10)
                })

        ' The top row puts the filter caption beside a 30-wide collapse button, with 2 right
        ' padding on the row.
        Views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                        .Padding = New Windows.Forms.Padding(0, 0, 2, 0),
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 41,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                    .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                },
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                    .Control = _cfg.Fields.FilterPanelCollapseButton,
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 30
                                }
                            }
                  })

        ' The FILTER_PANEL row has no fixed height, unlike the 41, 22 and 39 rows around it. It
        ' holds the panel returned by GetFilterPanel, which is built at this point during
        ' CreateScreen.
        Views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = GetFilterPanel()
                                }
                            }
                  })
        ' A 22-high row for the validation label sits between the filter fields and the buttons.
        Views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 22,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.Filter_ValidationLabel
                                }
                            }
                  })
        ' The clear and filter buttons are separated by a 10-wide empty cell acting as a gap, and
        ' the row has 5 left and 10 right padding.
        Views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .Padding = New Windows.Forms.Padding(5, 0, 10, 0),
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 39,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.FilterPanelClearButton
                                },
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 10
                                },
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.FilterPanelFilterButton
                                }
                 }
                  })

        ' The collapsed filter column starts at width 0, so only the expanded column takes space
        ' when the screen is first built. It still carries its own expand button and label rows.
        Views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Windows.Forms.Padding(5, 0, 2, 10),
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 0
                })

        ' The expand button is pinned at 30 wide, the same width as the collapse button in the
        ' expanded column, and is followed by an empty cell.
        Views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 41,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                    .Control = _cfg.Fields.FilterPanelExpandButton,
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 30
                                },
                                New RalnoRo.WinForms.Layout.Views.ViewCell()
                            }
                  })

        ' The collapsed label sits in a 36-wide cell on a 100-high row.
        Views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 100,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                    .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 36
                                }
                            }
                  })

        ' The content column is added third, so ViewColumns(2) below refers to it.
        Views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The Grid tab is registered before the tab dock is placed in the content cell. Initialise
        ' later selects this tab by the same name, so the two strings must stay equal.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        Views(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.Tabs.TabDock
                                }
                 }
                  })

        ' Wraps both sections in a LayoutPanel with the SCREEN_PANEL id and returns it.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(Views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the Grid tab's panel: one section, column, row and cell, each at 100 percent. The
    ''' grid gets 10 padding from the column and 6 more below itself.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim Views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        Views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
        Views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With
                        {
                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                            .Width = 100,
                            .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                        })
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.Percent,
                    .Height = 100
            })
        Views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                         .Control = _cfg.Fields.Grid,
                         .WidthSizeType = Windows.Forms.SizeType.Percent,
                         .Width = 100,
                         .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
               })
        ' Assigning to the function name sets the return value. With AutoScroll on, the 935 by 200
        ' AutoScrollMinSize gives the panel a minimum scrollable area, so a tab smaller than that
        ' scrolls rather than squeezing the grid further.
        GetGridPanel = New RalnoRo.WinForms.Layout.Panels.Panel(Views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the contents of the FILTER_PANEL row. After a top padding of 20, it places label and
    ''' input pairs for role, active flag and search text, separated by 12-high spacer rows. Labels
    ''' get 23-high rows and inputs 29-high rows.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim Views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        Views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
        ' The column's 5 right padding keeps the inputs clear of the column edge.
        Views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
            {
                         .HeightSizeType = Windows.Forms.SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                        {
                            New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.UserRoleIDFilterComboBox_Label
                                }
                        }
                  })
        ' The role combo box sits in its own 29-high row below its label.
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
        {
                      .HeightSizeType = Windows.Forms.SizeType.Absolute,
                      .Height = 29,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                        {
                            New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.UserRoleIDFilterComboBox
                                }
                        }
                  })
        ' This is a 12-high spacer with no cells, separating the role filter from the active flag.
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 12
                  })
        ' The active flag row puts the label first and the checkbox in a 13-wide cell after it, on
        ' one line instead of the label-above-input pattern used by the other filters.
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
        {
                      .HeightSizeType = Windows.Forms.SizeType.Absolute,
                      .Height = 29,
                      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                        {
                        New RalnoRo.WinForms.Layout.Views.ViewCell() With
                            {
                                    .Control = _cfg.Fields.IsActiveFilterCheckBox_Label
                                },
                            New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                     .Control = _cfg.Fields.IsActiveFilterCheckBox,
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 13
                                }
                        }
                  })
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 12
                  })
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
        {
                      .HeightSizeType = Windows.Forms.SizeType.Absolute,
                      .Height = 23,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                        {
                            New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
                                }
                        }
                  })

        ' The search text box row matches the combo box row's 29 height.
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                            {
                                New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                {
                                    .Control = _cfg.Fields.DBSearchTextFilterTextBox
                                }
                            }
                  })


        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                        {
                            .HeightSizeType = Windows.Forms.SizeType.Absolute,
                            .Height = 12
                  })


        ' A final row added with AddRow and no settings follows the last spacer, below all the
        ' fields.
        Views(0).ViewColumns(0).AddRow()
        ' The 210 passed with the sections matches the expanded filter column's 215 width less its
        ' 5 left padding.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(Views, 210)
    End Function

    ''' <summary>
    ''' Builds the Report tab's panel: one section, column and row holding a single cell that sets
    ''' Report from _cfg.Fields instead of Control. No sizes are set, so every part keeps its
    ''' defaults.
    ''' </summary>
    Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim Views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
        Views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
        Views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
        Views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                    {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Report = _cfg.Fields.Report_TabReport}
                    }
            })
        Return New RalnoRo.WinForms.Layout.Panels.Panel(Views)
    End Function

End Class
#End Region
End Namespace
