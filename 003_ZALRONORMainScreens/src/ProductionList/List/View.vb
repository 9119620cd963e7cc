' Builds the production list screen as a tree of RalnoRo layout sections, columns, rows and cells,
' placing controls that already exist on the configuration's Fields object rather than creating
' any. CreateScreen makes a fixed-height header section and a second section holding an expanded
' filter column, a zero-width collapsed filter column and a content column. GetFilterPanel and
' GetGridPanel build the nested filter form and the grid page that CreateScreen places there. The
' grid page is added to the configuration's tab dock under the name "Grid", and Initialise selects
' a tab by that same name. All three methods read the one Configuration kept in _cfg.
Namespace ProductionList.List
''' <summary>
''' Keeps no state besides the configuration. Layout objects are built anew on every CreateScreen
''' call, but the controls placed in them are the shared instances from _cfg.Fields. A second call
''' would therefore reuse those same controls and call AddTabToTabDock with "Grid" again.
''' </summary>
Public Class View

#Region "   CONSTRUCTORS"
    ''' <summary>
    ''' Only stores the reference and does not check it. A Nothing config shows up later as a
    ''' NullReferenceException in Initialise or CreateScreen, not here.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "   MEMBERS"
    ''' <summary>
    ''' Set only in the constructor and read by every other member. It supplies each control the
    ''' layout places, plus the Tabs object that owns the tab dock and the Grid tab.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "		INTERFACE"
    ''' <summary>
    ''' Selects the tab by name, so this string must match the name given to AddTabToTabDock in
    ''' CreateScreen. That call is where the tab is added, so CreateScreen has to run first for
    ''' "Grid" to exist.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub
#End Region

#Region "		GUI"

    ''' <summary>
    ''' Create screen
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' ScreenPanel
        Dim SCREEN_PANEL_SECTIONS As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' HeaderPanel
        SCREEN_PANEL_SECTIONS.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
            .HeightSizeType = SizeType.Absolute,
                                   .Height = 118
                                  })
        ' The header section is one column with the application colours from MAINFORMSV and 10 of
        ' padding on every side. Its three absolute rows (32 + 32 + 29 = 93) plus the 10 top and
        ' 10 bottom padding come to 113 of the section's fixed 118.
        SCREEN_PANEL_SECTIONS(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                               .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                               .BackColor = MAINFORMSV.ApplicationColor,
                                               .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
                                              })
        ' Rows are later reached by position (ViewRows(0), (1), (2)), so their order is that of
        ' these AddViewRow calls. Inserting or reordering a row here shifts which row each
        ' following ViewCells.Add targets.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                           .HeightSizeType = SizeType.Absolute,
                                               .Height = 32
                                                           })
        ' The title cell is sized by percentage while the next cell is a fixed 300. The title
        ' therefore takes the row's remaining width and the user-info label keeps its width as the
        ' screen resizes.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                          .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                          .WidthSizeType = SizeType.Percent,
                                                                          .Width = 100
                                                                        })
        ' Second cell of the first header row: the user-info label sits to the right of the title
        ' at a fixed 300 width.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                          .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                          .WidthSizeType = SizeType.Absolute,
                                                                          .Width = 300
                                                                        })
        ' The second header row carries only the subtitle, which spans the full row at 100
        ' percent.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                           .HeightSizeType = SizeType.Absolute,
                                               .Height = 32
                                                           })
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                          .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                          .WidthSizeType = SizeType.Percent,
                                                                          .Width = 100
                                                                        })
        ' The third header row (29 high) gets a bare ViewCell with no control, so it reserves
        ' height inside the header without showing anything.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                           .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                                           })
        ' Completes the 93-high stack of rows inside the 118-high header section; changing any row
        ' height changes how much of that fixed height is left unused.
        SCREEN_PANEL_SECTIONS(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        ' FILTER and CONTENT panels
        SCREEN_PANEL_SECTIONS.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

        ' Expanded Filter Panel
        SCREEN_PANEL_SECTIONS(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                               .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                               .BackColor = MAINFORMSV.ApplicationColor,
                                               .ForeColor = MAINFORMSV.ForeColor,
                                               .WidthSizeType = SizeType.Absolute,
                                               .Width = 215,
                                               .Padding = New Padding(5, 0, 0, 10)
                                              })
        ' ViewColumns(0) of the second section is the expanded filter column, 215 wide. Its first
        ' row is 41 high and pairs the filter label, which has no width set, with a collapse
        ' button fixed at 30. The row's right padding of 2 keeps the button off the column edge.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                           .Padding = New Padding(0, 0, 2, 0),
                                                           .HeightSizeType = SizeType.Absolute,
                                               .Height = 41,
                                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                           {
                                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                                            },
                                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 30
                                                            }
                                                           }
                                                          })
        ' This row is tagged with the FILTER_PANEL id and, unlike its neighbours, has no height
        ' set. Its cell holds the panel returned by GetFilterPanel, which is called here as a
        ' parameterless function. Each CreateScreen call therefore builds a fresh filter panel.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetFilterPanel}
                                                               }
                                                            })
        ' A 22-high row below the filter form that holds the filter validation label, placed
        ' between the filter inputs and the action buttons.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                                               .Height = 22,
                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                                     {
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                                     }
                                                            })
        ' Button row, 39 high with 5 left and 10 right padding. It holds three cells: Clear, an
        ' empty cell fixed at 10 that keeps the two buttons apart, and Filter. Removing the spacer
        ' would put Clear and Filter directly side by side.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .Padding = New Padding(5, 0, 10, 0),
                                                               .HeightSizeType = SizeType.Absolute,
                                                               .Height = 39,
                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                                     {
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                       New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute,
                                                                                                               .Width = 10},
                                                                       New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                                     }
                                                            })

        ' Collapsed Filter Panel
        SCREEN_PANEL_SECTIONS(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                               .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                               .BackColor = MAINFORMSV.ApplicationColor,
                                               .ForeColor = MAINFORMSV.ForeColor,
                                               .Padding = New Padding(5, 0, 2, 10),
                                               .WidthSizeType = SizeType.Absolute,
                                               .Width = 0
                                              })
        ' ViewColumns(1) is the collapsed filter column. It is created with an absolute width of
        ' 0, while the expanded column has 215, so only the expanded form has width when the
        ' screen is first built. Its first row mirrors the 41-high header of the expanded column:
        ' the expand button is fixed at 30, and an empty cell follows it.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 41,
                                                                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                                {
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                        .Control = _cfg.Fields.FilterPanelExpandButton,
                                                                        .WidthSizeType = SizeType.Absolute,
                                                                        .Width = 30
                                                                    },
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell
                                                                }
                                                               })
        ' The second row of the collapsed column is 100 high and holds the collapsed filter label
        ' in a cell fixed at 36 wide.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 100,
                                                                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                                {
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                                        .WidthSizeType = SizeType.Absolute,
                                                                        .Width = 36
                                                                    }
                                                                }
                                                               })

        'Content Panel
        SCREEN_PANEL_SECTIONS(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                               .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                              })

        ' Set up new tab content
        _cfg.Fields.Tabs.AddTabToTabDock("Grid",
                                      GetGridPanel)

        ' ViewColumns(2) is the content column, because it was the third AddViewColumn call on
        ' this section. Its single row holds the tab dock, which is the same object that just
        ' received the Grid tab built by GetGridPanel. The grid therefore reaches the screen
        ' through the dock, not through a cell of its own.
        SCREEN_PANEL_SECTIONS(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                                {
                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With
                                                                    {
                                                                        .Control = _cfg.Fields.Tabs.TabDock
                                                                    }
                                                                }
                                                            })


        ' Wraps both sections into the top-level LayoutPanel tagged with the SCREEN_PANEL id. The
        ' list passed in is created fresh on each call.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(SCREEN_PANEL_SECTIONS) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the page shown in the Grid tab. This is one section, one column and one row, each
    ''' sized at 100 percent, so the grid control from _cfg.Fields fills the page inside a
    ''' 10-padding border on every side.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Local list for this page only; it is handed to the Panel constructor at the end.
        Dim GRID_PANEL_SECTIONS As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' Grid Panel
        GRID_PANEL_SECTIONS.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
            .HeightSizeType = SizeType.Percent,
                                   .Height = 100
                                   })
        ' The column's 10 padding on all sides frames the grid inside the tab page.
        GRID_PANEL_SECTIONS(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
                                             .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
                                             })
        ' A single row taking the full percentage height, so the grid stretches vertically with
        ' the page.
        GRID_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                                         })
        ' The 6 bottom padding on the grid cell adds to the column's own 10 of padding below the
        ' grid.
        GRID_PANEL_SECTIONS(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                             .Control = _cfg.Fields.Grid,
                                                             .WidthSizeType = SizeType.Percent,
                                                         .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
                                                         })

        ' AutoScroll is turned on with a minimum scroll area of 935 by 200. When the page is
        ' smaller than that, it scrolls rather than squeezing the grid below those sizes.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(GRID_PANEL_SECTIONS) With {
            .AutoScrollMinSize = New System.Drawing.Size(935, 200),
            .AutoScroll = True
        }

    End Function

    ''' <summary>
    ''' Builds the vertical filter form placed in the FILTER_PANEL row of the expanded filter
    ''' column. Each filter follows the same pattern: a 23-high label row, a 29-high control row,
    ''' then a 12-high empty spacer row. The checkbox filter is the exception and puts label and box
    ''' side by side in one 29-high row.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Local list for this panel, passed to the Panel constructor together with the fixed
        ' height at the end.
        Dim FILTER_PANEL_SECTIONS As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The single section's 20 top padding pushes the first label down from the expanded
        ' column's header row. This padding is not part of the 361 passed at the end.
        FILTER_PANEL_SECTIONS.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                                      .Padding = New Padding(0, 20, 0, 0)
                                  })
        ' The column's 5 right padding keeps the combo boxes and date pickers off the column's
        ' right edge.
        FILTER_PANEL_SECTIONS(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With
                                               {
                                                    .Padding = New Padding(0, 0, 5, 0)
                                               })
        ' Label row for the first filter; the combo box it describes sits in the next row.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 23,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductionListTypeIDFilterComboBox_Label}
                                                               }
                                                            })
        ' Combo box row, 29 high, which is 6 taller than the 23-high label rows above it.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductionListTypeIDFilterComboBox}
                                                               }
                                                                        })
        ' A 12-high row with no cells, used purely as a gap between one filter group and the next.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 12
                                                                        })
        ' Second filter group, laid out like the first: label, combo box, gap.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 23,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}
                                                               }
                                                            })
        ' Combo box for the second filter group.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox}
                                                               }
                                                            })
        ' Gap after the second filter group.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 12
                                                                        })
        ' Third filter group, again label, combo box, gap.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 23,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}
                                                               }
                                                            })
        ' Combo box for the third filter group.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29,
                                                               .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                                               {
                                                                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.JobIDFilterComboBox}
                                                               }
                                                            })
        ' Gap after the third filter group.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 12
                                                                        })
        ' The checkbox group uses one 29-high row instead of a label row plus a control row. The
        ' label cell has no width set, and the checkbox is fixed at 13 wide beside it, so the
        ' label takes the rest of the row.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 29,
                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                           {
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsUnconfirmedFilterCheckBox_Label},
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsUnconfirmedFilterCheckBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 13}
                                           }
                            })

        ' Gap after the checkbox row.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                                                               .HeightSizeType = SizeType.Absolute,
                               .Height = 12
                                                            })
        ' Label for the start date picker.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 23,
                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                           {
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}
                                           }
                                            })
        ' Start date picker, 29 high like the combo box rows.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 29,
                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                           {
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker}
                                           }
                                            })
        ' Gap between the two date groups.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 12
                                                            })
        ' Label for the end date picker.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 23,
                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                           {
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}
                                           }
                                            })
        ' End date picker.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 29,
                                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                           {
                                            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker}
                                           }
                                            })
        ' Final 12-high gap. It is the last absolute row counted in the 361 passed to the Panel
        ' constructor below.
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With
                                           {
                               .HeightSizeType = SizeType.Absolute,
                               .Height = 12
                                            })


        ' Add empty row to look better when expanding
        FILTER_PANEL_SECTIONS(0).ViewColumns(0).AddRow

        ' 361 equals the sum of every absolute row height above: three label/combo groups at 23 +
        ' 29 + 12 = 64 each give 192, the checkbox row and its gap add 29 + 12 = 41, and the two
        ' date groups add 64 each, so 192 + 41 + 128 = 361. The 20 section padding and the unsized
        ' trailing row are not included. Adding, removing or resizing a row here means this number
        ' must change with it.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(FILTER_PANEL_SECTIONS, 361)

    End Function

#End Region

End Class
End Namespace
