' Builds the purchase order analysis list screen out of nested layout descriptions: sections hold
' columns, columns hold rows, and rows hold cells that each host a control or report taken from
' the Fields of the injected Configuration. CreateScreen produces the whole screen: a fixed-height
' header section above a second section split into an expanded filter column, a zero-width
' collapsed filter column and a content column whose only cell is the tab dock. While building, it
' calls GetFilterPanel for the filter inputs and registers the panel from GetGridPanel as the
' "Grid" tab. Initialise then selects that tab, and DisplayReportReportPanel docks a "Report" tab
' built by GetReportReportPanel. The input controls, grid, report and tab dock all come from
' Configuration; this class only places them.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Screens.Configuration
Imports RalnoRo.WinForms.Layout

Namespace PurchaseOrderAnalysis.List

    ''' <summary>
    ''' Keeps no layout state between calls; every builder method starts from a new local section
    ''' list, so calling one twice produces a second, separate layout.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and never reassigned; every method reaches the controls and
        ''' the tab dock through its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout exists until CreateScreen is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Selects the tab named "Grid", which CreateScreen registers while it builds the content
        ''' column, so this call depends on CreateScreen having run first.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        Public Sub DisplayReportReportPanel()

            ' A new report panel is built on every call, but its cell always hosts the same
            ' Report_TabReport field, so repeated calls wrap one report in fresh panels under the
            ' same tab name.
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())

        End Sub

        ''' <summary>
        ''' Columns are reached by position (ViewColumns(0), (1), (2)) right after each
        ''' AddViewColumn, so the add order is what ties each With block to its column; inserting or
        ''' reordering an AddViewColumn call shifts those indexes and puts rows in the wrong column.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim viewSections As New List(Of ViewSection)
            ' Header section is fixed at 118 pixels; its three rows take 32, 32 and 29 pixels, 93
            ' in all, and with the column's 10-pixel top and bottom padding they use 113 of the
            ' 118.
            viewSections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                })


            ' The header column takes its back and fore colours from MAINFORMSV, the same pair
            ' given to both filter columns below, so header and filter area share one colour
            ' scheme.
            viewSections(0).AddViewColumn(New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)
                }
                )


            ' First header row holds the title and the user info side by side.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })


            ' SizeType is the Windows Forms enumeration, under which a Percent cell takes the
            ' width left after Absolute cells; in a 1000-pixel row the 300-pixel user info cell
            ' would leave the title 700.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )


            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 300
                }
            )


            ' Second row holds only the subtitle, stretched across the full header width.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })


            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                })


            ' This row's single cell has no control, so its 29 pixels only add blank space under
            ' the subtitle.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' FILTER_PANEL_EXPANDED
            viewSections.Add(New ViewSection())
            ' The second section sets no size of its own; it gets three columns, added in the
            ' order expanded filter, collapsed filter, content.
            With viewSections(1)


                ' Expanded filter column, fixed at 215 pixels; being added first it is
                ' ViewColumns(0) of this section.
                .AddViewColumn(New ViewColumn() With {
                                   .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                   .BackColor = MAINFORMSV.ApplicationColor,
                                   .ForeColor = MAINFORMSV.ForeColor,
                                   .WidthSizeType = SizeType.Absolute,
                                   .Width = 215,
                                   .Padding = New Padding(5, 0, 0, 10)
                               }
                              )

            End With

            With viewSections(1).ViewColumns(0)

                ' Heading row: the filter label fills the width beside a fixed 30-pixel collapse
                ' button, with 2 pixels of right padding on the row.
                .AddViewRow(New ViewRow() With {
                                                .Padding = New Padding(0, 0, 2, 0),
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 41,
                                                .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell With {
                                                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                                    },
                                                    New ViewCell With {
                                                        .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                        .WidthSizeType = SizeType.Absolute,
                                                        .Width = 30
                                                    }
                                                }
                                               }
                               )

                ' The filter inputs from GetFilterPanel (called here without parentheses, which
                ' Visual Basic allows) go in the only row of this column with no height given; the
                ' other three rows are fixed at 41, 22 and 39 pixels. The row carries the
                ' FILTER_PANEL id.
                .AddViewRow(New ViewRow() With {
                                            .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                            .ViewCells = New List(Of ViewCell) From {
                                                New ViewCell With {
                                                    .Control = GetFilterPanel
                                                }
                                            }
                                        }
                           )

                ' A 22-pixel row for the filter validation label, between the inputs and the
                ' buttons.
                .AddViewRow(New ViewRow() With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 22,
                                        .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                                .Control = _cfg.Fields.Filter_ValidationLabel
                                            }
                                        }
                                    }
                           )

                ' Button row: the clear and filter buttons are separated by an empty 10-pixel cell
                ' that serves only as a gap.
                .AddViewRow(New ViewRow() With {
                                        .Padding = New Padding(5, 0, 10, 0),
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 39,
                                        .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelClearButton
                                            },
                                            New ViewCell With {
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 10
                                            },
                                            New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelFilterButton
                                            }
                                        }
                                    }
                           )

            End With

            ' FILTER_PANEL_COLLAPSED
            With viewSections(1)

                ' Collapsed filter column, ViewColumns(1), starts at width 0, so when the screen
                ' is first built only the expanded column occupies space and this column's
                ' controls have no width to show in.
                .AddViewColumn(New ViewColumn() With {
                                   .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                   .BackColor = MAINFORMSV.ApplicationColor,
                                   .ForeColor = MAINFORMSV.ForeColor,
                                   .Padding = New Padding(5, 0, 2, 10),
                                   .WidthSizeType = SizeType.Absolute,
                                   .Width = 0
                               }
                              )

            End With

            With viewSections(1).ViewColumns(1)

                ' Top row mirrors the expanded heading: a fixed 30-pixel expand button, then an
                ' empty cell filling the rest.
                .AddViewRow(New ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 41,
                                               .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell With {
                                                        .Control = _cfg.Fields.FilterPanelExpandButton,
                                                        .WidthSizeType = SizeType.Absolute,
                                                        .Width = 30
                                                    },
                                                    New ViewCell
                                               }
                                               }
                           )

                ' A 100-pixel-tall row whose single 36-pixel cell holds the collapsed filter
                ' label.
                .AddViewRow(New ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 100,
                                               .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell With {
                                                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                        .WidthSizeType = SizeType.Absolute,
                                                        .Width = 36
                                                    }
                                               }
                                               }
                           )

            End With

            With viewSections(1)

                ' Content column, ViewColumns(2), gets only an id and no width settings, so its
                ' size comes from the ViewColumn defaults.
                .AddViewColumn(New ViewColumn() With {
                                   .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                               }
                              )

            End With

            ' The grid panel is registered as the "Grid" tab before the tab dock is placed in the
            ' content column; Initialise later selects this tab by that same name.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            With viewSections(1).ViewColumns(2)

                ' The content column's single row and cell host the whole tab dock, so the grid
                ' tab and any report tab added later both appear here.
                .AddViewRow(New ViewRow() With {
                               .ViewCells = New List(Of ViewCell) From {
                                   New ViewCell With {
                                       .Control = _cfg.Fields.Tabs.TabDock
                                   }
                               }
                           }
                           )

            End With

            ' The LayoutPanel receives the finished section list and is tagged with the
            ' SCREEN_PANEL id.
            Return New LayoutPanel(viewSections) With {
                       .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
                   }
        End Function


        ''' <summary>
        ''' Builds the grid tab with one section, column, row and cell, each sized at 100 percent,
        ''' so the grid fills the panel inside the column's 10-pixel padding.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                })


            viewSections(0).AddViewColumn(New ViewColumn With {
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(10, 10, 10, 10)
            }
                )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                })


            ' The cell's 6-pixel bottom padding adds to the column's own 10, leaving 16 pixels
            ' between the grid and the panel's lower edge.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.Grid,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            )

            ' With AutoScroll on and a 935 by 200 AutoScrollMinSize, once the visible area is
            ' smaller than that in either direction the panel shows scroll bars instead of
            ' squeezing its content further.
            Return New Panel(viewSections) With {
                    .AutoScrollMinSize = New Size(935, 200),
                    .AutoScroll = True
                }
        End Function

        ''' <summary>
        ''' Builds the filter inputs as one column of eight groups, each a 23-pixel label row, a
        ''' 29-pixel input row and a 12-pixel blank spacer; each group is 64 pixels, so the eight
        ''' take 512 below the section's 20-pixel top padding.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim viewSections As New List(Of ViewSection)
            ' The 20-pixel top padding puts space between the top of this panel and the first
            ' filter label.
            viewSections.Add(New ViewSection() With {
                                 .Padding = New Padding(0, 20, 0, 0)
                }
                )


            ' Five pixels of right padding on the column keep the inputs off the panel's right
            ' edge.
            viewSections(0).AddViewColumn(New ViewColumn() With {
                                              .Padding = New Padding(0, 0, 5, 0)
                }
                )


            ' Group order top to bottom: purchase order number, supplier, product type, product,
            ' order date from and to, delivery date from and to, order status; moving a group
            ' means moving its label, input and spacer rows together.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.PurchaseOrderNoFilterTextBox
                        }
                    }
                }
            )


            ' Spacer rows carry no cells; only their 12-pixel height matters, and each one closes
            ' the group above it.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            ' Supplier group, built the same way: label row, then a combo box row of the same
            ' 29-pixel height as the text box above.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.SupplierIDFilterComboBox_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.SupplierIDFilterComboBox
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.ProductTypeIDFilterComboBox
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.ProductIDFilterComboBox_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.ProductIDFilterComboBox
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            ' Order date range: the from picker group comes before the to picker group, each
            ' following the same label, input, spacer pattern.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderFromDateFilterDatePicker_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderFromDateFilterDatePicker
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderToDateFilterDatePicker_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderToDateFilterDatePicker
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            ' Delivery date range, laid out like the order date range above it.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryFromDateFilterDatePicker_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryFromDateFilterDatePicker
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryToDateFilterDatePicker_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryToDateFilterDatePicker
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )


            ' Order status is the last of the eight groups.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderStatusIDFilterComboBox_Label
                        }
                    }
                }
            )


            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderStatusIDFilterComboBox
                        }
                    }
                }
            )


            ' The final spacer follows order status, so the 64-pixel pattern holds for all eight
            ' groups.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            ' AddRow with no arguments appends one more row after the last spacer, with no
            ' settings given here.
            viewSections(0).ViewColumns(0).AddRow

            ' The Panel is built from the finished sections together with the value 576 as its
            ' second constructor argument.
            Return New Panel(viewSections, 576)
        End Function

        ''' <summary>
        ''' Builds the report tab: one default section, column, row and cell, where the cell is
        ''' given a Report instead of a Control, the only such cell in this class.
        ''' </summary>
        Private Function GetReportReportPanel() As Panel

            Dim viewSections As New Generic.List(Of ViewSection) From {
                New ViewSection()
            }

            viewSections.Item(0).AddViewColumn(New ViewColumn())
            With viewSections.Item(0).ViewColumns.Item(0)

                .AddViewRow(New ViewRow() With {
                                .ViewCells = New List(Of ViewCell) From {
                                    New ViewCell With {
                                        .Report = _cfg.Fields.Report_TabReport
                                    }
                                }
                            }
                           )

            End With

            ' Unlike GetGridPanel, no scroll settings are applied to this panel.
            Return New Panel(viewSections)
        End Function


    End Class

End Namespace
