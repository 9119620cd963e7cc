' Builds the WinForms layout of a stock-required list screen from nested sections, columns, rows
' and cells, filling each cell with a control taken from the injected configuration's Fields.
' CreateScreen assembles a header section and a content section, builds the filter panel and the
' grid panel through private helpers, and registers the grid as the "Grid" tab in the tab dock it
' places on screen. Initialise then selects that "Grid" tab. DisplayReportReportPanel adds a
' second tab named "Report" that holds the configured report. Beyond that tab dock, the class
' keeps no state of its own.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout

Namespace StockRequired.List

    ''' <summary>
    ''' Arranges controls only: every control, label and report it positions is read from
    ''' _cfg.Fields, so behaviour and data binding live outside this class.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once by the constructor and read by every builder method; the tab dock, grid, filter
        ''' controls and report all come from its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Selects the tab by the name "Grid", which is the name CreateScreen uses when it adds the
        ''' grid panel to the tab dock.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub
        ''' <summary>
        ''' Each call builds a fresh report panel through GetReportReportPanel and hands it to the
        ''' tab dock under the name "Report".
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
        End Sub
        ''' <summary>
        ''' Sections, columns and rows are later read back by position, so the order of the Add
        ''' calls fixes their indexes: section 0 is the header and section 1 the content. Within
        ''' section 1, column 0 is the expanded filter panel (215 wide), column 1 the collapsed
        ''' filter strip (width 0, so it starts hidden) and column 2 the content panel.
        ''' </summary>
        Public Function CreateScreen() As Panels.LayoutPanel
            ' Each Views.ViewSection added here becomes one horizontal band of the returned
            ' LayoutPanel.
            Dim aListOfSections As New List(Of Views.ViewSection)

            'Header Panel
            aListOfSections.Add(New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header's three fixed rows take 32 + 32 + 29 = 93 pixels, and the 10-pixel top
            ' and bottom padding brings that to 113, which fits inside the 118-pixel absolute
            ' section height.
            aListOfSections(0).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, _
                                                                                    .BackColor = MAINFORMSV.ApplicationColor, _
                                                                                    .ForeColor = MAINFORMSV.ForeColor, _
                                                                                    .Padding = New Padding(10, 10, 10, 10)
                                                                                    })
            '------Date/Title Row
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell is sized at 100 percent while the user-info cell beside it is a fixed
            ' 300 pixels, so the title takes whatever width the user-info cell leaves over.
            aListOfSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Added after the title, so the user-info label sits at the right-hand end of the
            ' first header row.
            aListOfSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})


            '------Subtitle Row
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle is the only cell in the second header row and spans its full width.
            aListOfSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            '------Calendar/Buttons Row
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The button cell is 160 pixels wide, and its 10-pixel right padding keeps a gap
            ' before the next cell.
            aListOfSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.AddPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' An empty cell with default sizing follows the button and occupies the rest of the
            ' row.
            aListOfSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell)


            'Content Panel
            aListOfSections.Add(New Views.ViewSection)

            'Filter Panel
            aListOfSections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

            '------Expanded Filter Panel Header Row
            aListOfSections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells =
                                                 New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

            '------Expanded Filter Panel Filter Row
            aListOfSections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = GetFilterPanel()}}})

            '------Expanded Filter Panel Validation Row 
            aListOfSections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})


            '------Expanded Filter Panel Button Row
            aListOfSections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells =
                                                 New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                             New Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                             New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            '----Collapsed Filter Panel
            aListOfSections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

            '------Collapsed Filter Panel Expand Button Row
            aListOfSections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells =
                                                New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                            New Views.ViewCell}})
            '------Collapsed Filter Panel Collapsed Filter Label Row
            aListOfSections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            'Content Panel
            aListOfSections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The grid panel is registered as the "Grid" tab here, before the tab dock itself is
            ' put into a cell, so the dock already holds that tab when the screen is returned.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            ' ViewColumns(2) is the third column added to section 1 and has no width set, unlike
            ' the 215-pixel and 0-pixel filter columns beside it; it holds the whole tab dock.
            aListOfSections(1).ViewColumns(2).AddViewRow(New Views.ViewRow With {.ViewCells = New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})


            'Screen
            Return New Panels.LayoutPanel(aListOfSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function
        ''' <summary>
        ''' Wraps the configured grid in a panel with one section, one column and one row, each
        ''' sized at 100 percent, so the grid spans the panel apart from its padding.
        ''' </summary>
        Private Function GetGridPanel() As Panels.Panel

            ' Unlike CreateScreen, this panel has a single section.
            Dim aListOfSections As New List(Of Views.ViewSection)
            ' With a height of 100 percent, the one section fills the panel vertically.
            aListOfSections.Add(New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The 10-pixel padding on every side of this column insets the grid from the panel
            ' edges.
            aListOfSections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            '------Grid Row
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The 6-pixel bottom padding leaves a gap under the grid, in addition to the column's
            ' own 10-pixel padding.
            aListOfSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Section Return
            Dim s As New Panels.Panel(aListOfSections)
            ' With AutoScroll on, a client area narrower than 935 or shorter than 200 pixels gets
            ' scroll bars instead of squeezing the grid below that size.
            s.AutoScrollMinSize = New System.Drawing.Size(935, 200)
            ' Turns scrolling on, so the minimum size set above takes effect.
            s.AutoScroll = True

            ' The caller adds this panel to the tab dock as the "Grid" tab.
            Return s

        End Function
        ''' <summary>
        ''' Stacks the filter controls in one column. Each of the five combo boxes gets a 23-pixel
        ''' label row, a 29-pixel control row and a 12-pixel spacer, which is 64 pixels each, or 320
        ''' in total. Each of the two check boxes gets a 29-pixel row, with its label beside a
        ''' 13-pixel-wide box, and a 12-pixel spacer, which adds another 82. Those fixed rows sum to
        ''' 402, the value passed to the Panel constructor.
        ''' </summary>
        Private Function GetFilterPanel() As Panels.Panel

            ' Every row below goes into column 0 of this single section, in the order they appear
            ' on screen.
            Dim aListOfSections As New List(Of Views.ViewSection)
            'Filter Panel
            aListOfSections.Add(New Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            ' The 5-pixel right padding keeps the filter controls off the right edge of the filter
            ' column.
            aListOfSections(0).AddViewColumn(New Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            '-----Product Type label
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                                                New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            '-----Product Type
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            ' A 12-pixel empty row separates the product type group from the product group that
            ' follows.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-----Product label
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})
            '-----Product
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})
            ' A 12-pixel spacer separating the product group from the supplier group.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-----Supplier label
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox_Label}}})
            '-----Supplier
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox}}})
            ' A 12-pixel spacer separating the supplier group from the client group.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-----Client label
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}})
            '-----Client 
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}}})
            ' A 12-pixel spacer separating the client group from the job group.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-----Job label
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}}})
            '-----Job 
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox}}})
            ' A 12-pixel spacer before the first check-box row; check-box rows have no separate
            ' label row.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            '-----Is Consumable
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.IsConsumableFilterCheckBox_Label},
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.IsConsumableFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' A 12-pixel spacer separating the two check-box rows.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-----Is Purchase Req
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of Views.ViewCell) From {
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.IsPurchaseReqFilterCheckBox_Label},
                                                                    New Views.ViewCell With {.Control = _cfg.Fields.IsPurchaseReqFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The last fixed spacer; it completes the 402-pixel total of the fixed rows.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Adds one more row after the fixed rows, this time through AddRow and without an
            ' explicit height or cells.
            aListOfSections(0).ViewColumns(0).AddRow()
            'Section Return
            Return New Panels.Panel(aListOfSections, 402)

        End Function
        ''' <summary>
        ''' Builds the panel behind the "Report" tab: one section, one column and one row whose
        ''' single cell carries the configured report.
        ''' </summary>
        Private Function GetReportReportPanel() As Panels.Panel
            ' A collection initializer creates the list with its one section already in it, rather
            ' than adding the section afterwards.
            Dim aListOfSections As New List(Of Views.ViewSection) From {New Views.ViewSection}
            ' The column uses default sizing; no width or padding is set here.
            aListOfSections(0).AddViewColumn(New Views.ViewColumn)
            ' This cell sets Report instead of Control, unlike every other cell in the class.
            aListOfSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.ViewCells = New List(Of Views.ViewCell) From {
                                                                            New Views.ViewCell With {.Report = _cfg.Fields.Report_TabReport}}})
            ' No size is passed here, unlike the filter panel, which passes its 402-pixel total.
            Return New Panels.Panel(aListOfSections)
        End Function

    End Class

End Namespace
