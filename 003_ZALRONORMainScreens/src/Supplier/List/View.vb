Namespace Supplier.List
    ''' <summary>
    ''' Arranges the supplier list screen by building `ViewSection`, `ViewColumn`, `ViewRow` and
    ''' `ViewCell` objects around controls held in the configuration's `Fields`. `CreateScreen`
    ''' builds a fixed-height header band and a body band with three columns: an expanded filter
    ''' column, a collapsed filter column and a content column. It calls `GetFilterPanel` to nest
    ''' the filter inputs, and it calls `GetGridPanel` to wrap the grid, which it registers as the
    ''' "Grid" tab before docking the tab control in the content column. `Initialise` selects that
    ''' tab, so it depends on `CreateScreen` having already added it. The class creates no input
    ''' controls of its own; it only places the ones the configuration supplies.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' The controls placed by every builder method, and the `Tabs` object, come from this
        ''' configuration. It is set once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' Stores the configuration without checking it, so a `Nothing` argument only fails later,
        ''' when `CreateScreen` or `Initialise` reads `Fields`.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub


        Public Sub Initialise()

            ' The "Grid" tab is only added to the tab dock inside `CreateScreen`, so this call
            ' belongs after the screen has been built.
            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub
        ''' <summary>
        ''' Returns the whole screen as one `LayoutPanel` tagged `SCREEN_PANEL`, made of two
        ''' sections: the header band at index 0 and the body band at index 1.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel


            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The header height is fixed at 118. Its three rows below add up to 32 + 32 + 29 = 93,
            ' and the column's 10 top and 10 bottom padding bring that to 113, which still fits.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            'row for Screen Title Label
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Rows and columns are reached by index in the order they were added, so
            ' `ViewRows(0)`, `(1)` and `(2)` follow these `AddViewRow` calls. Inserting a row
            ' earlier shifts every index after it.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes a percent share of the row, while the user info label beside it
            ' keeps a fixed 300 width.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The add button is 160 wide with 10 right padding. It is followed by an empty default
            ' cell in the same row.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddSupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            ' The body section sets no height, unlike the header, so its size is left to the
            ' section's defaults.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' Column order matters: this column is `ViewColumns(0)`, the collapsed filter column
            ' is `(1)` and the content column is `(2)`, and the code below addresses them by those
            ' indexes. The expanded filter column is fixed at 215 wide.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

            ' The expanded filter column's top row is 41 high, holding the filter label and a
            ' 30-wide collapse button.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
                    From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel} _
                          , New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

            ' This row sets no height and holds the nested panel from `GetFilterPanel`. It carries
            ' the `FILTER_PANEL` id, unlike the fixed-height rows around it.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL _
                            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}}})
            ' Filter Panel Validation Label 
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22 _
                                 , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' The clear and filter buttons are kept apart by an empty cell fixed at 10 wide.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
                    From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton} _
                          , New RalnoRo.WinForms.Layout.Views.ViewCell with { .WidthSizeType = SizeType.Absolute, .Width = 10} _
                          , New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton} _
                          }})

            ' The collapsed column starts at width 0, so at first only the 215-wide expanded
            ' column is visible. Both columns use the same `ApplicationColor` background.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            viewSections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 41 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
                    From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton _
                                                    , .WidthSizeType = SizeType.Absolute, .Width = 30} _
                          , New RalnoRo.WinForms.Layout.Views.ViewCell()}})
            ' The collapsed label sits in a cell 36 wide and 100 high, below the 41-high row
            ' holding the 30-wide expand button.
            viewSections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 100 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
                    From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel _
                                                    , .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            ' The content column is `ViewColumns(2)` and sets no width, unlike the two filter
            ' columns beside it.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            'Grid
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' The tab dock is placed only after the "Grid" tab has been registered on it just
            ' above.
            viewSections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
                    From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function




        ''' <summary>
        ''' Wraps the grid in a one-section, one-column, one-row panel where each level takes 100
        ''' percent. The column adds 10 padding on every side, and the grid cell adds 6 below.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' With `AutoScroll` on, a panel shown smaller than 935 by 200 scrolls instead of
            ' squeezing the grid below that size.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}


        End Function

        ''' <summary>
        ''' Stacks the three filter inputs in a single column, each label above its input. Label
        ''' rows are 23 high, input rows 29 high, and 12-high empty rows sit between the groups.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel


            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The section has 20 top padding, and the column below has 5 right padding.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow _
            With {.HeightSizeType = SizeType.Absolute, .Height = 23 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
            From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SupplierTypeIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 29 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
            From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SupplierTypeIDFilterComboBox}}})
            ' gap row
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 23 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
            From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 29 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
            From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            ' gap row
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' Unlike the other inputs, the active checkbox shares a row with its label, in a cell
            ' fixed at 13 wide.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With _
            {.HeightSizeType = SizeType.Absolute, .Height = 29 _
            , .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                          New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label} _
                                                        , New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox _
                                                            , .WidthSizeType = SizeType.Absolute, .Width = 13}}})

            ' gap row
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddRow()

            ' The 169 passed here equals the sum of the fixed row heights above: 23 + 29 + 12 + 23
            ' + 29 + 12 + 29 + 12 = 169. Changing any of those heights leaves the two out of step.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, 169)

        End Function

    End Class
End Namespace
