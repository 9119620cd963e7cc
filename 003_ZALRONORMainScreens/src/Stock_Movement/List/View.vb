' Builds the layout for a stock movement list screen out of nested sections, columns, rows and
' cells, placing controls that all come from the shared configuration's Fields. CreateScreen makes
' a fixed-height header section and a main section with three columns side by side: an expanded
' filter column, a collapsed filter strip that starts at width 0, and a content column that hosts
' the tab dock. The Grid tab is added to the dock while CreateScreen runs.
' DisplayReportReportPanel adds a Report tab when it is called. Within this class the Grid tab is
' added only by CreateScreen, so Initialise's SelectTab("Grid") expects CreateScreen to have run
' first.
Option Explicit On
Option Strict On
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace Stock_Movement.List

    Public Class View

#Region "Fields"
        ''' <summary>
        ''' The view only decides where controls go and how they are sized; every control, and the
        ''' tab container, is taken from _cfg.Fields, so the same instances appear in the layout
        ''' that other code reads from the configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

        ''' <summary>
        ''' The config is stored without a check, so a Nothing config only fails later, the first
        ''' time a method reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config

        End Sub

        ''' <summary>
        ''' This selects the tab by its name, "Grid", which must match the name used when
        ''' CreateScreen adds the grid tab.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' GetReportReportPanel is invoked on each call, so every call builds a new report panel
        ''' before handing it to the tab dock under the name "Report".
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            '
            '  Add the report to the tab
            '
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel)

        End Sub


        ''' <summary>
        ''' The result is a single LayoutPanel whose first section is the header and whose second
        ''' section holds the filter columns and the content column side by side; the caller
        ''' receives it with the SCREEN_PANEL id.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            '*******************************************************************************
            '
            ' TASK:    Create the View for the screen
            '
            '*******************************************************************************

            Dim panelSections As New List(Of ViewSection)

            'Header Panel
            panelSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
            ' The header column has 10 pixels of padding on each side, so its three fixed rows (32
            ' + 32 + 29 = 93) plus 20 pixels of vertical padding come to 113, which fits inside
            ' the 118-pixel section height.
            panelSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                            .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                               .Padding = New Padding(10, 10, 10, 10)})


            ' In this first row the title cell is sized by percent while the user-info cell has a
            ' fixed 300 width, so when the window is resized the title is the cell that stretches.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                      .Width = 100})

            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                                          .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                      .Width = 300})

            ' The subtitle gets a row of its own and takes the full row width through a single 100
            ' percent cell.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                        .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                      .Width = 100})

            ' The last header row holds an empty cell and acts as a 29-pixel spacer below the
            ' subtitle.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            panelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            '
            ' Filtering Panel
            ' 
            panelSections.Add(New ViewSection)
            ' The expanded filter column is fixed at 215 pixels, while the collapsed column added
            ' after it is set to width 0. As built here, only the expanded filter shows until one
            ' of these widths is changed.
            panelSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                            .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                           .Width = 215,
                                                               .Padding = New Padding(5, 0, 0, 10)})
            ' The top row pairs the expanded-filter label with a 30-pixel collapse button. The
            ' label cell has no size set, so it takes whatever the layout gives a cell by default.
            panelSections(1).ViewColumns(0).AddViewRow(
                New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41,
                                  .ViewCells = New List(Of ViewCell) From
                                               {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})

            ' This row carries the FILTER_PANEL id and is the only row in this column with no
            ' fixed height, so it is the one that takes up the height left over by the 41, 22 and
            ' 39 pixel rows around it.
            panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                                         .ViewCells = New List(Of ViewCell) From
                                                   {New ViewCell With {.Control = GetFilterPanel}}})

            ' The 22-pixel row below the filter inputs holds the filter validation label, keeping
            ' it between the inputs and the buttons.
            panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                         .Height = 22,
                                                                         .ViewCells = New List(Of ViewCell) From
                                                                                        {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

            ' The clear and filter buttons share the row and are separated by an empty 10-pixel
            ' cell; the row's own padding adds 5 pixels on the left and 10 on the right.
            panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39,
                                                                         .ViewCells = New List(Of ViewCell) From
                                                                         {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                          New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10},
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})


            '
            ' Filtering Panel 2
            ' 
            panelSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                                            .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                               .Padding = New Padding(5, 0, 2, 10),
                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                               .Width = 0})

            ' The collapsed strip's first row puts the expand button at 30 pixels, the same width
            ' as the collapse button in the expanded column, and adds an empty cell that takes the
            ' rest of the row.
            panelSections(1).ViewColumns(1).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                  .Height = 41,
                                  .ViewCells = New List(Of ViewCell) From
                                               {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30},
                                                New ViewCell()}})

            ' The collapsed label gets a fixed 36 by 100 area.
            panelSections(1).ViewColumns(1).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                  .Height = 100,
                                  .ViewCells = New List(Of ViewCell) From
                                               {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})

            '
            '  Content Panel
            '
            panelSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetGridPanel is invoked here, since VB allows a call without parentheses, so the
            ' grid tab is built and added before the tab dock itself is placed into the content
            ' cell below.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
            ' The content column has no width set. The whole tab dock control goes into its only
            ' cell, so the Grid tab and any Report tab added later appear there.
            panelSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From
                                                   {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(panelSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' The grid fills one 100 percent cell inside 10 pixels of padding on every side, with
        ''' another 6 pixels below it from the cell's own padding.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim panelSections As New List(Of ViewSection)

            panelSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            panelSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid,
                                                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                      .Width = 100,
                                                                                        .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll on, the 935 by 200 minimum size sets when the tab content starts to
            ' scroll instead of shrinking further.
            Return New Panel(panelSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Each filter follows the same pattern: a 23-pixel label row, a 29-pixel input row, then a
        ''' 12-pixel spacer. Nine such filters take 9 × 64 = 576 pixels. The check box row and its
        ''' spacer add 41, for 617 fixed pixels below the section's 20-pixel top padding.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            '*******************************************************************************
            '
            ' TASK:    Create the FilterPanel for the screen
            '
            '*******************************************************************************
            Dim panelSections As New List(Of ViewSection)

            'Filters
            panelSections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            ' The 5-pixel right padding on this column keeps the inputs clear of the filter
            ' column's edge.
            panelSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.StockLocationIDFilterComboBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.StockLocationIDFilterComboBox}}})

            ' The 12-pixel empty rows like this one separate each filter from the next and hold no
            ' cells.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.MovementTypeIDFilterComboBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.MovementTypeIDFilterComboBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            ' The date range uses two separate pickers, From and To, each with its own label row,
            ' laid out like the combo box filters above.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            ' The number filters below use text boxes but keep the same 23/29/12 row pattern as
            ' the combo boxes, so all inputs line up in one column.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.StockTakeNoFilterTextBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.StockTakeNoFilterTextBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.ProductionListNoFilterTextBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.ProductionListNoFilterTextBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                .ViewCells = New List(Of ViewCell) From
                                                {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            ' Unlike the other filters, the check box shares one row with its label: the label
            ' cell stretches, and the check box is held to a fixed 13-pixel width.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                           .ViewCells = New List(Of ViewCell) From
                                                           {New ViewCell With {.Control = _cfg.Fields.IsCurrentFilterCheckBox_Label},
                                                            New ViewCell With {.Control = _cfg.Fields.IsCurrentFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}}})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            ' This row is added without a fixed height, unlike every row above it in this column,
            ' so it is the one that takes any extra height.
            panelSections(0).ViewColumns(0).AddRow() ' to fill in the empty bit

            ' The filter sections go to the Panel constructor together with the fixed value 681.
            Return New Panel(panelSections, 681)
        End Function

        ''' <summary>
        ''' Within this class the report panel is built only when DisplayReportReportPanel asks for
        ''' it; CreateScreen does not build it.
        ''' </summary>
        Private Function GetReportReportPanel() As Panel

            '*******************************************************************************
            '
            ' TASK:    Create the report for the screen
            '
            '*******************************************************************************
            Dim panelSections As New List(Of ViewSection)

            panelSections.Add(New ViewSection)
            panelSections(0).AddViewColumn(New ViewColumn)
            ' The single cell sets Report rather than Control, so it hosts the configured
            ' Report_TabReport in one default-sized section, column and row.
            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From
                                                   {New ViewCell With {.Report = _cfg.Fields.Report_TabReport}}})

            Return New Panel(panelSections)
        End Function

    End Class

End Namespace
