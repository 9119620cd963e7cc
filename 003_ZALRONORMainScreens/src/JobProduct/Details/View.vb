' Builds a screen layout out of ViewSection, ViewColumn, ViewRow and ViewCell objects, and places
' in it controls that all come from the Configuration passed to the constructor. CreateScreen is
' the entry point. It assembles a fixed-height header and a second section split into an expanded
' filter column, a collapsed filter column and a content column. It also registers five tab
' panels, each built by a private Get...Panel function, in the tab dock that it then places in the
' content column. Initialise selects the "Main" tab, and the two Display...ReportPanel methods add
' report tabs on demand, building a fresh panel on each call.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace JobProduct.Details
''' <summary>
''' Keeps no state of its own beyond the configuration. Every function below builds a new list of
''' sections on each call, so two calls yield two separate layout trees, both pointing at whatever
''' controls _cfg.Fields returns at that moment.
''' </summary>
Public Class View

    ''' <summary>
    ''' Supplies every control, grid, label and report placed by this class, and the tab dock
    ''' itself. It is set once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The "Main" key matches the first tab registered in CreateScreen, so this selection depends
    ''' on CreateScreen having already run.
    ''' </summary>
    Sub Initialise()

        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub

    ''' <summary>
    ''' Adds this report tab only when asked, not in CreateScreen. Each call builds a new report
    ''' panel, and AddTabToTabDock decides how an existing "BOMCostingReport" key is handled.
    ''' </summary>
    Sub DisplayBOMCostingReportReportPanel()

        _cfg.Fields.Tabs.AddTabToTabDock("BOMCostingReport", GetBOMCostingReportReportPanel())

    End Sub

    ''' <summary>
    ''' Follows the same on-demand pattern as the costing report, using the "BOMSignOutSheet" key
    ''' and the sign-out sheet report panel.
    ''' </summary>
    Sub DisplayBOMSignOutSheetReportPanel()

        _cfg.Fields.Tabs.AddTabToTabDock("BOMSignOutSheet", GetBOMSignOutSheetReportPanel())

    End Sub

    ''' <summary>
    ''' Returns the full screen. The five working tabs are registered inside this function, so
    ''' Initialise, which selects one of them by key, has to come after it.
    ''' </summary>
    Function CreateScreen() As LayoutPanel

        ' The header's 118 pixels cover its three fixed rows (32 + 32 + 29 = 93) plus the column's
        ' 10-pixel top and bottom padding (113), leaving 5 pixels spare.
        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

        'Header
        views(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        'Title
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title label takes the row's percent share, while the user info label in the next
        ' cell keeps a fixed 300 pixels.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        'Subtitle
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        'Toolbar
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The three toolbar buttons get fixed widths of 160, 171 and 178 (509 pixels together),
        ' each with 10 pixels of right padding as the gap to the next cell.
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditJobButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewProductionListButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditProductionListButton, .WidthSizeType = SizeType.Absolute, .Width = 178, .Padding = New Padding(0, 0, 10, 0)})

        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell) 'filler cell

        'Filter bar
        views.Add(New ViewSection)
        'Expanded filter panel
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        'Header
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = (New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}})})
        'Filters
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = (New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}})})
        ' Reserves a fixed 22-pixel strip for the validation label just below the filter panel
        ' row. The filter panel row is the only row in this column without a fixed height (the
        ' others are 41, 22 and 39).
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = (New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}})})
        'Footer(clear/filter buttons)
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        'Collapsed filter panel
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        'Header
        views(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = (New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell})})
        'Vertical filter panel title label
        views(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = (New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}})})

        'Content Panel
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Each tab panel is built now and registered under a string key. "Main" is also the key
        ' that Initialise selects, so renaming it here means changing it there as well.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("JobProduct_Total", GetJobProduct_TotalPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("StockAllocation", GetStockAllocationPanel())
        ' BOMCosting and BOMSignOut hold the grid tabs. Their report tabs are added separately,
        ' under the BOMCostingReport and BOMSignOutSheet keys, by the two Display methods.
        _cfg.Fields.Tabs.AddTabToTabDock("BOMCosting", GetBOMCostingPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("BOMSignOut", GetBOMSignOutPanel())

        ' The content column comes third, after the 215-pixel expanded filter column and the
        ' collapsed column that starts at width 0, and it sets no width of its own. Its single row
        ' holds the tab dock, which by now contains the five tabs registered above.
        views(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The outer LayoutPanel gets the SCREEN_PANEL id. The header, both filter columns and the
        ' content column carry their own ids from the same constants class.
        Return New LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the main tab from three stacked sections: a 97-pixel button area, a grid section
    ''' sized at 100 percent, and a 35-pixel footer holding Cancel and Save.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        ' 97 is three 29-pixel button rows (87) plus the column's 10-pixel top padding.
        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 97}}
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ''Fields

        'col 0
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Column 0 is 200 wide with 10 pixels of padding on each side, leaving 180, so the widest
        ' button here (171) still fits. The 6-pixel bottom padding spaces the stacked buttons
        ' apart.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddJobProductButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddProductSelection_CreateFromJobButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddProductButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
        'col 1
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' This empty cell sized at 100 percent gives column 1 its only content, filling the top
        ' section beside the buttons.
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        'Grid
        views(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        ' The grid's row and cell are both set to 100 percent, so the grid is the part of this tab
        ' that takes the height left between the fixed top and footer sections.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'Footer
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        views(2).AddViewColumn(New ViewColumn)
        ' The footer row is 30 high inside the 35-pixel section.
        views(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell) 'filler cell
        ' Cancel is added after the filler cell and before Save. Each button is 100 wide with 10
        ' pixels of right padding.
        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll is on with a minimum size of 935 by 447. Against 97 + 35 = 132 pixels of
        ' fixed sections, that leaves at least 315 pixels for the grid section.
        Return New Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 447), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Follows the main tab's pattern without the footer. The top section holds one button, a
    ''' percent spacer column, and a 500-pixel column of three filter check boxes, all above the
    ''' totals grid.
    ''' </summary>
    Private Function GetJobProduct_TotalPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 97}}
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ''Fields

        'col 0
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_EditReturnToStockListButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
        'col 1
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        'col 2
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each check box row pairs a 150-pixel label with a check box set to 100 percent. In the
        ' 500-pixel column with 20 pixels of side padding, that leaves 330 pixels for the check
        ' box cell.
        views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsPurchaseReqFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsPurchaseReqFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsOnOrderFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsOnOrderFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The three 29-pixel rows plus 10 pixels of top padding come to the same 97 as the section
        ' height.
        views(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsInstockFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_Total_IsInstockFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'Grid
        views(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobProduct_TotalGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' 287 minus the 97-pixel top section leaves 190 pixels for the grid section, the same grid
        ' allowance as the stock allocation tab.
        Return New Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 287), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' The top section is a single 29-pixel row plus 10 pixels of top padding (39). A percent
    ''' spacer column comes first, so the 500-pixel purchase order filter column sits after it.
    ''' </summary>
    Private Function GetStockAllocationPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39}}
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ''Fields

        'col 0
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
        'col 1
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockAllocation_PurchaseOrderIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        ' The label is fixed at 150 pixels, and the combo box takes 100 percent of what the column
        ' leaves after padding, which is 330.
        views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockAllocation_PurchaseOrderIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'Grid
        views(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockAllocationGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' 229 minus 39 leaves 190 pixels for the grid, matching the totals tab.
        Return New Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 229), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' A single percent section whose only column stacks the grid in a 100 percent row over a fixed
    ''' 29-pixel row for its label.
    ''' </summary>
    Private Function GetBOMCostingPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

        ''Fields

        'col 0
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BOMCostingGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BOMCostingGrid_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

        ' The minimum size is 935 by 200. The sign-out tab below uses the same size and structure.
        Return New Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Same structure as GetBOMCostingPanel, using the sign-out grid and its label instead.
    ''' </summary>
    Private Function GetBOMSignOutPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

        ''Fields

        'col 0
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BOMSignOutGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BOMSignOutGrid_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

        Return New Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the stacked filter fields for the expanded filter column. Each filter is a 23-pixel
    ''' label row, a 29-pixel control row and a 12-pixel gap row, in client, job, product type and
    ''' search text order, followed by the not-consumable check box row.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        ' The 20 pixels of top padding separate the first label from whatever sits above this
        ' panel in the expanded column.
        Dim views As New List(Of ViewSection) From {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}
        views(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
        ' The fixed rows add up to 4 × 64 = 256, plus 29 + 12 = 297 pixels, or 317 with the top
        ' padding.
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' The label and check box share one 29-pixel row. The check box cell is fixed at 13
        ' pixels, and the label cell has no width set.
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsNotConsumableFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsNotConsumableFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddRow()

        ' Unlike the tab panels, this one uses the three-argument constructor with zero padding
        ' and sets no AutoScroll size.
        Return New Panel(views, 269, New Padding(0, 0, 0, 0))

    End Function

    ''' <summary>
    ''' Builds the report tab content: one section, one column and one row holding a single cell
    ''' whose Report property is set instead of Control.
    ''' </summary>
    Private Function GetBOMCostingReportReportPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection}
        views(0).AddViewColumn(New ViewColumn)
        ' BOMCostingReport_TabReport is the only content of this panel.
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.BOMCostingReport_TabReport}}})

        ' Passes Nothing as the second argument, where GetFilterPanel passes a number, along with
        ' zero padding.
        Return New Panel(views, Nothing, New Padding(0, 0, 0, 0))

    End Function

    ''' <summary>
    ''' Same structure as the costing report panel, carrying the sign-out sheet report instead.
    ''' DisplayBOMSignOutSheetReportPanel calls it on each display.
    ''' </summary>
    Private Function GetBOMSignOutSheetReportPanel() As Panel

        Dim views As New List(Of ViewSection) From {New ViewSection}
        views(0).AddViewColumn(New ViewColumn)
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.BOMSignOutSheet_TabReport}}})

        ' Matches GetBOMCostingReportReportPanel's constructor call, so both report tabs get
        ' identical spacing.
        Return New Panel(views, Nothing, New Padding(0, 0, 0, 0))

    End Function

End Class
End Namespace
