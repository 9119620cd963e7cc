' Lays out a supplier-product list screen from controls already held in the configuration's
' Fields, placing them into nested section, column, row and cell definitions rather than creating
' them. CreateScreen builds the outer screen: a fixed-height header section, then a body section
' with an expanded filter column, a collapsed filter column and a content column. The content
' column holds a tab dock, and CreateScreen registers its Grid tab there. GetFilterPanel and
' GetGridPanel supply the nested panels for the body. Initialise selects that Grid tab, so
' CreateScreen should run first. DisplayReportReportPanel adds a Report tab on demand.
Imports ZALRONOR.Main.Screens.SupplierProduct.List
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace SupplierProduct.List
Public Class View
    ''' <summary>
    ''' The only state; every control and the tab dock placed on the screen are read from its
    ''' Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The configuration is stored without checking, so a Nothing value only fails when a later
    ''' method reads Fields.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by its name, "Grid", which is the name CreateScreen passes when it adds the
    ''' grid tab.
    ''' </summary>
    Public Sub Initialise()

        _cfg.Fields.Tabs.SelectTab("Grid")

    End Sub

    ''' <summary>
    ''' Add Report Tab
    ''' </summary>
    Public Sub DisplayReportReportPanel()
        ' A new report panel is built by GetReportReportPanel on each call and handed to the tab
        ' dock under the name "Report".
        _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel)
    End Sub

    Public Function CreateScreen() As LayoutPanel

        ' Header section has a fixed height of 118; its three rows below total 32 + 32 + 29 = 93,
        ' plus 10 top and 10 bottom padding gives 113.
        Dim viewSections As New List(Of ViewSection) From
            {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

        viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Rows are reached by position (ViewRows(0), (1), (2)), so each AddViewRow must come
        ' before the lines that index it.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes the percentage-sized share beside the user info label, which is fixed at
        ' 300 wide.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' An empty cell leaves the third header row as blank space of height 29.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' The body section sets no size of its own, unlike the fixed-height header above it.
        viewSections.Add(New ViewSection())

        ' Expanded filter column is fixed at 215 wide and is tagged with the expanded-filter
        ' constant as its Id.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

        ' The top row pairs the filter heading with a 30-wide collapse button on its right.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                               New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' This row is tagged with the filter-panel Id and holds the nested panel from
        ' GetFilterPanel.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' A 10-wide empty cell separates the Clear and Filter buttons.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                              New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                              New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed column starts with width 0, so at first only the expanded filter column
        ' takes horizontal space.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' The collapsed column holds the 30-wide expand button and, beneath it, a 36-wide
        ' collapsed label.
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                           New ViewCell}})
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' As the third column added, this becomes ViewColumns(2), the index used when the tab dock
        ' is placed.
        viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid tab is registered before the tab dock is put into its cell. Its name matches
        ' the one Initialise selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

        viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The outer panel is tagged with the screen-panel Id.
        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}


    End Function

    ''' <summary>
    ''' Builds the grid tab: a full-height section for the grid, then a 35-high bar holding an empty
    ''' cell followed by the fixed 100-wide Cancel and Save buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panel

        Dim viewSections As New List(Of ViewSection) From
            {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The 6 bottom padding keeps the grid off the button bar.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, the panel shows scroll bars once it is smaller than 935 by 240.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the filter column's contents as label/input pairs of 23 and 29 high, each followed by
    ''' a 12 spacer, so each block takes 64. Four blocks give 256; the checkbox row and its spacer
    ''' add 41, and the top padding 20, for 317.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        Dim viewSections As New List(Of ViewSection) From
            {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
            }

        ' The 5 right padding keeps the inputs clear of the column edge.
        viewSections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The checkbox shares its row with its label, fixed at 13 wide, instead of sitting beneath
        ' it.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                                                                        New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' A final row is appended after the last spacer.
        viewSections(0).ViewColumns(0).AddRow()

        Return New Panel(viewSections, 338)


    End Function

    ''' <summary>
    ''' Builds the report tab as one cell that uses the cell's Report property instead of Control.
    ''' </summary>
    Private Function GetReportReportPanel() As Panel

        Dim viewSections As New List(Of ViewSection) From
            {New ViewSection}

        viewSections(0).AddViewColumn(New ViewColumn)
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.Report_TabReport}}})

        Return New Panel(viewSections)

    End Function

End Class
End Namespace
