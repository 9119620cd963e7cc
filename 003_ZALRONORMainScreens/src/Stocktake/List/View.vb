' Builds the stocktake list screen as nested sections, columns, rows and cells, placing controls
' taken from the Fields of the configuration given to the constructor. CreateScreen stacks a
' fixed-height header section over a body section that holds an expanded filter column, a
' collapsed filter column and a content column. GetFilterPanel fills the body's filter row, and
' GetGridPanel supplies the panel that CreateScreen registers on the tab dock under "Grid".
' Initialise selects a tab by that same name, so the two strings must stay equal.
Imports ZALRONOR.Main
Imports RalnoRo.WinForms

Namespace Stocktake.List
    Public Class View
        ''' <summary>
        ''' Supplies every control and the tab container used in the layout; it is set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab that CreateScreen adds under the name "Grid".
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Rows and columns are reached by position (ViewColumns(0), ViewRows(2) and so on), so
        ''' each index depends on the order of the Add calls before it; inserting an element earlier
        ''' shifts every later index. The finished two-section layout is returned tagged with
        ''' SCREEN_PANEL.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            ' Header section is 118 high; its rows take 32 + 32 + 29 = 93, and the column's
            ' padding adds 10 top and 10 bottom, giving 113.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
                      .HeightSizeType = SizeType.Absolute, .Height = 118})

            ' Header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV.
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                      .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)}
            )

            ' First header row: the title cell is sized by percent and the user-info cell by a
            ' fixed 300.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            ' Second row holds only the subtitle, at full percent width.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Third row holds the add button at a fixed 160 wide with 10 padding on its right,
            ' separating it from the next cell.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.AddStockTakeButton, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                 .Padding = New Padding(0, 0, 10, 0)
            })
            ' Empty cell with no control or size, placed after the button in the same row.
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            ' Body section has no height set, unlike the header's absolute 118.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' Expanded filter column, fixed at 215 wide and identified by EXPANDED_FILTER_PANEL.
            views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() _
                            With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
                                                               .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Title row of the expanded column: filter label beside a 30-wide collapse button.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                            With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                  {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                   New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

            ' Only row in this column without a height; it carries the FILTER_PANEL id and hosts
            ' the panel built by GetFilterPanel.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                            With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetFilterPanel()}}})

            ' 22-high row for the filter validation label, between the filter fields and the
            ' buttons.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                                With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                  New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

            ' Button row: clear button, a 10-wide cell with no control to space the two, then the
            ' filter button.
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                           .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                          New RalnoRo.WinForms.Layout.Views.ViewCell() _
                        With {.Control = _cfg.Fields.FilterPanelClearButton},
                      New RalnoRo.WinForms.Layout.Views.ViewCell() _
                        With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                      New RalnoRo.WinForms.Layout.Views.ViewCell() _
                        With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' Collapsed filter column starts at width 0, so at first only the expanded column
            ' takes horizontal space; it has its own id, COLLAPSED_FILTER_PANEL.
            views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() _
                            With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

            ' Collapsed column's top row matches the expanded title row's height of 41 and holds
            ' the 30-wide expand button plus an empty cell.
            views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                            With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                          New RalnoRo.WinForms.Layout.Views.ViewCell() _
                        With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                      New RalnoRo.WinForms.Layout.Views.ViewCell()}})
            ' 100-high row holding the collapsed filter label in a 36-wide cell.
            views(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() _
                            With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                          New RalnoRo.WinForms.Layout.Views.ViewCell() _
                            With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            ' Third body column, the one later reached as ViewColumns(2), has no width set and is
            ' tagged CONTENT_PANEL.
            views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() _
                            With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Grid panel is added to the tab dock under "Grid" before the dock itself is placed in
            ' the content column's only cell.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            views(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' One section, one column, one row and one cell, each sized at 100 percent, so the grid
        ''' control fills the panel inside the column's 10 padding on every side and a 6 padding
        ''' below the grid cell.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
                      .HeightSizeType = SizeType.Percent, .Height = 100})

            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() _
                            With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Panel is returned with AutoScroll on and a minimum scroll size of 935 by 200.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(views) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Single column stacking the date-from and date-to label/picker pairs and the unconfirmed
        ''' check box, with a 12-high spacer row after each group; the row heights sum to 23 + 29 +
        ''' 12 + 23 + 29 + 12 + 29 + 12 = 169, plus the section's top padding of 20.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            ' Top padding of 20 is set on the section, pushing the first label down.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

            ' Column padding leaves 5 on the right of every row.
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                               {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                               {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker}}})
            ' Spacer row with no cells.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                               {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                               {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker}}})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Check box row: the label cell fills the width and the check box cell is a fixed 13.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                                                                                   .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                               {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsUnconfirmedFilterCheckBox_Label},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsUnconfirmedFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                                               }})
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Ends the column with a row added through AddRow rather than AddViewRow, with no size
            ' or cells given.
            views(0).ViewColumns(0).AddRow()
            ' Unlike GetGridPanel, this panel is built with a second constructor argument, 233.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(views, 233)
        End Function

    End Class
End Namespace
