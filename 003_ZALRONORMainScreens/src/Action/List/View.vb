Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace Action.List
    Partial Public Class View

        ''' <summary>
        ''' Builds the screen in two sections: a fixed 118 px header, then a body with three columns
        ''' in order: expanded filter panel, collapsed filter panel and content. Code further down
        ''' reaches the content column by position, so keep the sections and columns in this order.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The collapsed filter column starts at zero width, so at first only the 215 px
            ' expanded filter column shows beside the content. In the header, the title and
            ' subtitle are sized in percent, so the title gets the width left over after the fixed
            ' 300 px user info cell.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118,
                    .ViewColumns =
                    {
                        New ViewColumn With
                        {
                            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Padding(10, 10, 10, 10),
                            .ViewRows =
                                {
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=32,
                                        .ViewCells = {
                                                        New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100},
                                                        New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}
                                                     }
                                    },
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=32,
                                        .ViewCells = {
                                                        New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}
                                                     }
                                    },
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=29,
                                        .ViewCells = {
                                                        New ViewCell With {.Control = _cfg.Fields.AddContactLog_ClientButton, .WidthSizeType = SizeType.Absolute, .Width=160, .Padding = New Padding(0, 0, 10, 0)},
                                                        New ViewCell With {.Control = _cfg.Fields.AddContactLog_SupplierButton, .WidthSizeType = SizeType.Absolute, .Width=160, .Padding = New Padding(0, 0, 10, 0)},
                                                        New ViewCell()
                                                     }
                                    }
                                }
                        }
                    }
                },
                New ViewSection With {
                .ViewColumns =
                    {
                        New ViewColumn With
                        {
                            .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 215,
                            .Padding = New Padding(5, 0, 0, 10),
                            .ViewRows =
                                {
                                    New ViewRow With
                                    {
                                        .Padding = New Padding(0, 0, 2, 0),
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=41,
                                        .ViewCells =
                                        {
                                             New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                             New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                                        }
                                    },
                                    New ViewRow With
                                    {
                                    .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                    .ViewCells =
                                        {
                                             New ViewCell With {.Control = GetFilterPanel()}
                                        }
                                    },
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                         .Height=22,
                                         .ViewCells =
                                        {
                                             New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                        }
                                    },
                                    New ViewRow With
                                    {
                                        .Padding = New Padding(5, 0, 10, 0),
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=39,
                                        .ViewCells = {
                                            New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                            New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                            New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                        }
                                    }
                                }
                        },
                        New ViewColumn With
                        {
                            .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Padding(5, 0, 2, 10),
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 0,
                            .ViewRows =
                                {
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=41,
                                        .ViewCells =
                                        {
                                            New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                            New ViewCell()
                                        }
                                    },
                                    New ViewRow With
                                    {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height=100,
                                        .ViewCells =
                                        {
                                            New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                                        }
                                    }
                                }
                        },
                        New ViewColumn With {.Id =RalnoRo.WinForms.Constants.View.CONTENT_PANEL}
                    }
                }
            }

            ' The grid is registered under the name "Grid", and Initialise selects the tab by that
            ' same name, so rename both together. The tab dock then goes into
            ' sections(1).ViewColumns(2). That index points at the content column only while the
            ' body keeps its expanded, collapsed, content order.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' Add Tabs
            sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                .ViewCells = {
                                                New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                }
                                                })

            ' The tab row is added to the body's content column before this point, so the list
            ' handed to the LayoutPanel already holds it. The header section is given an absolute
            ' height of 118 px. The body section and the content column set no size here; the two
            ' filter columns fix their own widths at 215 and 0 px. Only the outer panel gets the
            ' SCREEN_PANEL id. The HEADER_PANEL, EXPANDED_FILTER_PANEL, COLLAPSED_FILTER_PANEL and
            ' CONTENT_PANEL ids stay on the columns, and FILTER_PANEL stays on the row that hosts
            ' GetFilterPanel.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Puts the grid in one full-size cell with 10 px of padding on every side and an extra 6
        ''' px below the grid.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            ' One section, one column, one row and one cell, each sized at 100 percent, so the
            ' grid alone fills the tab page. If the paddings are taken from the space they sit in,
            ' the 935 by 200 minimum set below leaves the grid 915 px wide (935 minus 10 on each
            ' side). It leaves it 174 px high (200 minus 10 top, 10 bottom and the extra 6 below
            ' the grid).
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Percent,
                    .Height=100,
                    .ViewColumns = {
                        New ViewColumn() With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10,10,10,10),
                            .ViewRows = {
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Percent,
                                    .Height=100,
                                    .ViewCells = {
                                        New ViewCell With{.Control = _cfg.Fields.Grid , .WidthSizeType = SizeType.Percent , .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
                                    }
                                }
                            }
                        }
                    }
                }
            }

            ' With AutoScroll on, a tab area smaller than 935 by 200 px scrolls instead of
            ' squeezing the grid below that size.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Stacks the five filters (action type, action by, client, supplier and subject). Each
        ''' filter is a label row, an input row and a spacer row, in that order.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            ' Each filter group is 23 + 29 + 12 = 64 px high, so the five groups come to 320 px.
            ' Adding, removing or resizing a group changes that total.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .Padding = New System.Windows.Forms.Padding(0, 20, 0, 0),
                    .ViewColumns = {
                        New ViewColumn With {
                        .Padding = New System.Windows.Forms.Padding(0, 0, 5, 0),
                        .ViewRows = {
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 23 ,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ActionFilterIDFilterComboBox_Label}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 29,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ActionFilterIDFilterComboBox}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 23 ,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ActionByUIDFilterComboBox_Label}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 29,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ActionByUIDFilterComboBox}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 23 ,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}
                                    }
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 29,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 23 ,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox_Label}
                                    }
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 29,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 23 ,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.SubjectFilterTextBox_Label}
                                    }
                                },
                                New ViewRow() With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 29,
                                    .ViewCells = {
                                        New ViewCell With {.Control = _cfg.Fields.SubjectFilterTextBox}
                                    }
                                },
                                New ViewRow With{
                                    .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                }
                            }
                        }
                    }
                }
            }
            ' This appends one more row to the only column of the only section, after the fifteen
            ' rows declared above. It adds no cells and sets no height here. Because it is added
            ' after the initializer, it always ends up below the subject filter's 12 px spacer.
            ' New filter groups belong inside the initializer, so that this row stays last.
            sections(0).ViewColumns(0).AddRow()

            ' The 320 passed here equals the total of the filter group heights worked out above,
            ' so recheck both whenever the rows change.
            Return New Panel(sections, 320)
        End Function

    End Class
End Namespace
