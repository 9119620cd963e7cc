' Builds the nested section, column, row and cell layout for a stock total list screen, placing
' controls read from the shared configuration's Fields, and manages the tabs of its tab dock.
' CreateScreen puts a fixed-height header section above a body section that holds three columns
' side by side: an expanded filter column, a collapsed filter column that starts at zero width,
' and a content column holding the tab dock. While building the body, CreateScreen adds the "Grid"
' tab made by GetGridPanel, so it must run before Initialise selects that tab. GetFilterPanel
' supplies the stacked filter inputs. DisplayReportReportPanel adds a "Report" tab made by
' GetReportReportPanel whenever it is called.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace Stock_Total.List
Public Class View
    ''' <summary>
    ''' Set once in the constructor and read by every method; its Fields supplies every label,
    ''' button, filter input, grid, report and the tab container the layouts place.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects by name a tab that is added only inside CreateScreen, so this call relies on
    ''' CreateScreen having run first.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' A new report panel is built on each call and passed to the tab dock under the name "Report",
    ''' next to the "Grid" tab added in CreateScreen.
    ''' </summary>
    Public Sub DisplayReportReportPanel()
        _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
    End Sub
    ''' <summary>
    ''' create whole screen layout
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Two sections are built: section 0 is the header, with an absolute height of 118, and
        ' section 1 is the body holding the filter and content columns.
        Dim sections As New List(Of ViewSection)
        'form sections
        Dim formSection As New ViewSection() With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 118
        }
        sections.Add(formSection)
        ' The header column's three absolute rows add up to 32 + 32 + 29 = 93 pixels. With 10
        ' pixels of padding at the top and 10 at the bottom this comes to 113, which fits inside
        ' the section's 118.
        sections(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL,
                                   .BackColor = MAINFORMSV.ApplicationColor,
                                   .ForeColor = MAINFORMSV.ForeColor,
                                   .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        ' The local a points at whichever column is being filled. It is reassigned at each new
        ' column, so every AddViewRow through a goes to the column most recently picked.
        Dim a = sections(0).ViewColumns(0)

        a.AddViewRow(New ViewRow With {
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 32
                    })
        ' The title cell is sized Percent 100 and the user info cell Absolute 300. Under SizeType
        ' rules the title stretches with the form, while the user info keeps a fixed 300 pixels at
        ' the right end of the row.
        a.ViewRows(0).ViewCells.Add(New ViewCell() With {
                                       .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                       .WidthSizeType = Windows.Forms.SizeType.Percent,
                                       .Width = 100
                                       })
        a.ViewRows(0).ViewCells.Add(New ViewCell() With {
                                       .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                       .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                       .Width = 300
                                       })
        a.AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 32
                   })
        a.ViewRows(1).ViewCells.Add(New ViewCell() With {
                                       .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                       .WidthSizeType = Windows.Forms.SizeType.Percent,
                                       .Width = 100
                                       })

        a.AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                   })
        ' The third header row gets one empty cell, so its 29 pixels stay as blank space under the
        ' subtitle.
        a.ViewRows(2).ViewCells.Add(New ViewCell)
        sections.Add(New ViewSection)
        ' The expanded filter column is fixed at 215 pixels wide. Its left padding of 5 and bottom
        ' padding of 10 keep its content off the edge of the coloured column.
        sections(1).AddViewColumn(New ViewColumn With {.Id = EXPANDED_FILTER_PANEL,
                                   .BackColor = MAINFORMSV.ApplicationColor,
                                   .ForeColor = MAINFORMSV.ForeColor,
                                   .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                   .Width = 215,
                                   .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})
        a = sections(1).ViewColumns(0)
        ' The label cell has no width set, while the collapse button is fixed at 30 pixels, so the
        ' label fills what is left of the row after the 2-pixel right padding.
        a.AddViewRow(New ViewRow With
                    {
                     .Padding = New Windows.Forms.Padding(0, 0, 2, 0),
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 41,
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                      New ViewCell() With {
                       .Control = _cfg.Fields.FilterPanelCollapseButton,
                       .WidthSizeType = Windows.Forms.SizeType.Absolute,
                       .Width = 30
                      }}
                     })
        ' Among this column's rows, only the filter panel row has no absolute height; its
        ' neighbours are fixed at 41, 22 and 39 pixels. That leaves it as the row for the rest of
        ' the column's height.
        a.AddViewRow(New ViewRow With
                    {
                     .Id = FILTER_PANEL,
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Control = GetFilterPanel}}
                    })

        'filter search error label
        a.AddViewRow(New ViewRow() With {
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 22,
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Control = _cfg.Fields.Filter_ValidationLabel
                       }
                      }
                     })

        ' An empty cell 10 pixels wide sits between the clear and filter buttons as a gap. The two
        ' buttons set no width, so they share the width left after the spacer and the row padding
        ' of 5 and 10.
        a.AddViewRow(New ViewRow With
                    {
                     .Padding = New Windows.Forms.Padding(5, 0, 10, 0),
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 39,
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Control = _cfg.Fields.FilterPanelClearButton},
                       New ViewCell() With {
                       .WidthSizeType = Windows.Forms.SizeType.Absolute,
                       .Width = 10},
                     New ViewCell() With {
                       .Control = _cfg.Fields.FilterPanelFilterButton}
                     }
                    })

        ' The collapsed filter column starts at width 0, so when the screen is first laid out only
        ' the 215-pixel expanded filter column shows.
        sections(1).AddViewColumn(New ViewColumn With {.Id = COLLAPSED_FILTER_PANEL,
                                   .BackColor = MAINFORMSV.ApplicationColor,
                                   .ForeColor = MAINFORMSV.ForeColor,
                                   .Padding = New Windows.Forms.Padding(5, 0, 2, 10),
                                   .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                   .Width = 0})
        ' Columns in section 1 are added in the order expanded (index 0), collapsed (index 1) and
        ' content (index 2). Index 1 therefore selects the collapsed column just added.
        a = sections(1).ViewColumns(1)
        ' The empty second cell takes the rest of the row beside the 30-pixel expand button, which
        ' keeps the button at the left.
        a.AddViewRow(New ViewRow With
                    {
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 41,
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Control = _cfg.Fields.FilterPanelExpandButton,
                       .WidthSizeType = Windows.Forms.SizeType.Absolute,
                       .Width = 30},
                      New ViewCell()
                      }
                     })

        ' A cell 36 pixels wide inside a row 100 pixels tall gives the collapsed filter label a
        ' narrow, tall strip inside the zero-width column.
        a.AddViewRow(New ViewRow With
            {
             .HeightSizeType = Windows.Forms.SizeType.Absolute,
             .Height = 100,
             .ViewCells = New List(Of ViewCell) From {
              New ViewCell() With {
               .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
               .WidthSizeType = Windows.Forms.SizeType.Absolute,
               .Width = 36
              }
              }
             })

        ' In section 1, only the content column has no absolute width, unlike the 215 and 0 pixel
        ' filter columns. It is the column that holds the tab dock.
        sections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
        ' GetGridPanel is called here, so each CreateScreen call builds a new grid panel. It is
        ' added to the tab dock before the dock is placed in the content column below.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
        a = sections(1).ViewColumns(2)


        ' The content column has a single row with a single cell, so the tab dock, and whichever
        ' tab it shows, fills that column.
        a.AddViewRow(New ViewRow With
                     {
            .ViewCells = New List(Of ViewCell) From {
                     New ViewCell() With {
                     .Control = _cfg.Fields.Tabs.TabDock}
                 }
             })

        ' Wraps both sections in the returned layout and tags it with the SCREEN_PANEL Id, an
        ' imported constant like the other Ids above.
        Return New LayoutPanel(sections) With {
            .Id = SCREEN_PANEL
        }
    End Function

    ''' <summary>
    ''' Places the grid in one cell of a single section, column and row, each set to Percent 100.
    ''' The column's 10-pixel padding and the cell's 6-pixel bottom padding keep space around the
    ''' grid.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection() With {
                     .HeightSizeType = Windows.Forms.SizeType.Percent,
                     .Height = 100
                     })
        sections(0).AddViewColumn(New ViewColumn() With {
                                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                    })
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                .Height = 100
                                                })
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                               .Control = _cfg.Fields.Grid,
                                                               .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                               .Width = 100,
                                                               .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                               })
        ' With AutoScroll on, an AutoScrollMinSize of 935 by 200 makes the panel scroll once its
        ' visible area is narrower than 935 or shorter than 200 pixels, rather than shrinking the
        ' grid below that size.
        Return New Panel(sections) With {
            .AutoScrollMinSize = New Drawing.Size(935, 200),
            .AutoScroll = True}
    End Function

    ''' <summary>
    ''' The filter panel is one column: label and input pairs for product type, product and search
    ''' text, each pair 23 + 29 pixels tall with a 12-pixel gap after it, then a 29-pixel checkbox
    ''' row and a final gap. The fixed rows total 3 × (23 + 29 + 12) + 29 + 12 = 233 pixels, or 253
    ''' with the section's 20-pixel top padding.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        Dim sections As New List(Of ViewSection)

        ' The 20-pixel top padding on the section moves the first label down from the expanded
        ' filter header row. The column's 5-pixel right padding keeps the inputs off the column's
        ' right edge.
        sections.Add(New ViewSection() With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
        sections(0).AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

        'product type filter
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {
                                                         .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label
                                                         }
                                                     }
                                                  })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                     .Height = 29,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {
                                                         .Control = _cfg.Fields.ProductTypeIDFilterComboBox
                                                         }
                                                     }
                                                  })

        ' Empty rows 12 pixels tall with no cells act as spacers between the filter groups. The
        ' same spacer follows each group below.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                        .Height = 12})

        'product filter
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                               .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                               .Height = 23,
                                               .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell() With {
                                                   .Control = _cfg.Fields.ProductIDFilterComboBox_Label
                                                   }
                                               }
                                            })
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                     .Height = 29,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {
                                                         .Control = _cfg.Fields.ProductIDFilterComboBox
                                                         }
                                                     }
                                                  })
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                        .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                           .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                           .Height = 23,
                                           .ViewCells = New List(Of ViewCell) From {
                                               New ViewCell() With {
                                               .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
                                               }
                                           }
                                        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                     .Height = 29,
                                     .ViewCells = New List(Of ViewCell) From {
                                         New ViewCell() With {
                                         .Control = _cfg.Fields.DBSearchTextFilterTextBox
                                         }
                                     }
                                  })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                     .Height = 12})

        ' The label cell has no width, while the checkbox cell is fixed at 13 pixels, so the label
        ' takes the rest of the row and the box sits at its right end.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                     .Height = 29,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {
                                                         .Control = _cfg.Fields.HasUnAllocatedStockFilterCheckBox_Label
                                                         },
                                                           New ViewCell() With {
                                                            .Control = _cfg.Fields.HasUnAllocatedStockFilterCheckBox,
                                                            .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                            .Width = 13
                                                              }
                                                     }
                                                   })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                           .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                           .Height = 12})


        ' The column ends with a row from AddRow, after all the rows added with explicit settings.
        sections(0).ViewColumns(0).AddRow()

        Return New Panel(sections, 297)

    End Function
    ''' <summary>
    ''' Builds a single section, column, row and cell. The cell sets its Report property, not
    ''' Control, to Report_TabReport, and no sizes are given at any level.
    ''' </summary>
    Private Function GetReportReportPanel() As Panel

        Dim sections As New List(Of ViewSection) From {New ViewSection}
        sections(0).AddViewColumn(New ViewColumn)
        Dim a = sections(0).ViewColumns(0)

        a.AddViewRow(New ViewRow With
                    {
                     .ViewCells = New List(Of ViewCell) From {
                      New ViewCell() With {
                       .Report = _cfg.Fields.Report_TabReport}
                     }
                    })
        ' Unlike the filter panel, this panel is built with no numeric argument, and unlike the
        ' grid panel it has no scroll settings.
        Return New Panel(sections)

    End Function

End Class
End Namespace
