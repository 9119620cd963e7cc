Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace Product.List
    ''' <summary>
    ''' Lays out the product list from the controls held in the configuration's Fields: the header
    ''' with the add buttons, the filter columns and the tab dock with the Grid and Report tabs.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' This is the configuration whose Fields supplies every control the view places on screen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the "Grid" tab, which CreateScreen adds, so call this afterwards.
        ''' </summary>
        Public Sub Initialise()
            ' The name matches the "Grid" string that CreateScreen passes to AddTabToTabDock, so
            ' change both together.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Adds the "Report" tab holding the configuration's report.
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            ' GetReportReportPanel without parentheses is still a call in Visual Basic, so a new
            ' panel is built each time. Calling this method twice builds two panels and asks the
            ' dock for a second "Report" tab.
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel)
        End Sub

        ''' <summary>
        ''' Section 0 is the header. Section 1 holds the expanded filter, collapsed filter and
        ''' content columns, in that order.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Rows of 32, 32 and 29, plus 10 of top and 10 of bottom column padding, come to 113,
            ' which fits inside this 118-high header.
            Dim viewSections As New List(Of ViewSection) From
                {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

            ' The header column takes its colours from MAINFORMSV, as do both filter columns below
            ' it.
            viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Row 0 pairs the title, sized at 100 percent, with a fixed 300-wide user info cell.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The add buttons sit on the third header row, followed by an empty cell.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProductButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 10, 0)})
            ' Each add-button cell is 171 wide, with 10 of right padding.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProductSelectionButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The second section gets no height settings, unlike the fixed 118 of the header
            ' section.
            viewSections.Add(New ViewSection())

            ' This is column 0 of section 1: the expanded filter, 215 wide.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' The label cell has no width set, while the collapse button's cell is fixed at 30.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            ' GetFilterPanel is called here, so the filter panel is built while CreateScreen runs.
            ' This row carries the FILTER_PANEL id.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' The Clear and Filter buttons sit on either side of an empty spacer cell 10 wide.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                                  New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                                  New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' The collapsed filter column starts at zero width.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' This row mirrors the expanded column's 41-high top row, with the expand button in a
            ' 30-wide cell.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                               New ViewCell}})
            ' The collapsed label sits in a 36-wide cell inside a 100-high row.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            ' This is the third column of section 1, so it is reached below as ViewColumns(2).
            viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid tab is added to the dock before the dock is placed in the content row.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

            ' Index 2 holds only while exactly two columns come before the content column; adding
            ' a column before it shifts this index.
            viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' The panel has one section, one column and one row, each at 100 percent, with the grid in
        ''' the only cell. CreateScreen calls this once per screen it builds.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            Dim viewSections As New List(Of ViewSection) From
                {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100})

            Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' The panel is one column of filter rows, and the section's 20 of top padding sits above
        ''' the first filter.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim viewSections As New List(Of ViewSection) From
                {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}

            viewSections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

            ' Each filter is a 23-high label row, a 29-high input row and a 12-high gap.
            With _cfg.Fields
                ' With _cfg.Fields lets the array literals name controls with a leading dot, and
                ' each element is a two-control array.
                For Each filterPair In {New Control() {.ProductTypeIDFilterComboBox_Label, .ProductTypeIDFilterComboBox},
                                    New Control() {.SupplierIDFilterComboBox_Label, .SupplierIDFilterComboBox},
                                    New Control() {.DBSearchTextFilterTextBox_Label, .DBSearchTextFilterTextBox}}
                    ' Each array lists the label first and the input second, because index 0 fills
                    ' the label row and index 1 fills the input row.
                    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = filterPair(0)}}})
                    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = filterPair(1)}}})
                    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                Next

                ' Each check box filter puts its label and a 13-wide check box on one row.
                For Each filterPair In {New Control() {.IsConsumableFilterCheckBox_Label, .IsConsumableFilterCheckBox},
                                    New Control() {.IsActiveFilterCheckBox_Label, .IsActiveFilterCheckBox}}
                    ' Here index 0 and index 1 share one 29-high row, which is followed by a
                    ' 12-high gap.
                    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = filterPair(0)},
                                                                                New ViewCell With {.Control = filterPair(1), .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                Next
            End With

            ' This final row has no height settings and is not counted in the 274 passed to Panel.
            viewSections(0).ViewColumns(0).AddRow()

            ' 274 = three filters at 64 plus two check box rows at 41.
            Return New Panel(viewSections, 274)

        End Function

        ''' <summary>
        ''' A one-cell panel holding the configuration's report for the Report tab.
        ''' </summary>
        Private Function GetReportReportPanel() As Panel

            ' Unlike the other panels in this class, this panel's cell sets Report instead of
            ' Control.
            Dim viewSections As New List(Of ViewSection) From {New ViewSection}

            viewSections(0).AddViewColumn(New ViewColumn)
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.Report_TabReport}}})

            Return New Panel(viewSections)

        End Function

    End Class
End Namespace
