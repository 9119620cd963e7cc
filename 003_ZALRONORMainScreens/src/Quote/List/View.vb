' Builds the quote list screen out of nested sections, columns, rows and cells, and places
' controls that it reads from the configuration's Fields instead of creating them. CreateScreen
' lays out two bands. The top band is a fixed-height header. The bottom band has an expanded
' filter column, a collapsed filter column that starts at zero width, and a content column whose
' only cell is the tab dock. While building these, CreateScreen fills the filter column from
' GetFilterPanel and docks a "Grid" tab built by GetGridPanel, so Initialise, which selects that
' tab, has to run after CreateScreen. DisplayReportReportPanel docks a "Report" tab, built by
' GetReportReportPanel, on demand.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace Quote.List
Public Class View

    ''' <summary>
    ''' The view's only state. Every label, button, filter field, the grid, the tab dock and the
    ''' report are read from its Fields; the view only positions them and never constructs them.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Nothing is checked here, so a Nothing config surfaces only later, as a
    ''' NullReferenceException on the first use of _cfg.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The tab named "Grid" exists only after CreateScreen has docked it, so calling this first
    ''' depends on whatever SelectTab does with an unknown name.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub
    ''' <summary>
    ''' Each call builds a brand-new report panel and docks it under the name "Report".
    ''' </summary>
    Public Sub DisplayReportReportPanel()
        _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
    End Sub

    ''' <summary>
    ''' Returns the whole screen as one LayoutPanel tagged SCREEN_PANEL. As a side effect it adds
    ''' the Grid tab to the shared tab dock, so this call must come before Initialise.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Dim sections As New List(Of ViewSection)
        ' The header band is fixed at 118. Its three rows take 32 + 32 + 29 = 93, and the column's
        ' top and bottom padding add 10 + 10, for 113 in all.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                            .Height = 118})
        sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                        .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                        .Padding = New Padding(10, 10, 10, 10)})
        ' Rows are addressed by the position in which AddViewRow added them. ViewRows(0), (1) and
        ' (2) below are therefore the first, second and third rows added, and inserting a row
        ' earlier would shift every later index.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The title cell is sized by percent, while the user info cell is pinned at an absolute
        ' 300.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The add button is 160 wide, and its right padding of 10 keeps it clear of the cell that
        ' follows.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddQuoteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' This cell holds no control; it only occupies the rest of the row beside the button.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' No height is set on the body band, unlike the 118 given to the header.
        sections.Add(New ViewSection())
        ' The expanded filter column is an absolute 215 wide. It shares the header's application
        ' colours, so the filter area matches the header band.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                         .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                        .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ' The first row pairs the filter title label with a collapse button pinned at 30 wide.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From
                {
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                }
        ' This is the only row in this column without a fixed height. Its single cell holds the
        ' field stack that GetFilterPanel builds fresh on each CreateScreen call.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells = New List(Of ViewCell) From
                {
                New ViewCell() With {.Control = GetFilterPanel()}
                }
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22})
        ' The validation label gets its own 22-high row between the fields and the buttons.
        sections(1).ViewColumns(0).ViewRows(2).ViewCells = New List(Of ViewCell) From
                {
                New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
                }
        ' The clear and filter buttons are separated by an empty cell 10 wide, which gives them a
        ' fixed gap.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39})
        sections(1).ViewColumns(0).ViewRows(3).ViewCells = New List(Of ViewCell) From
                {
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
                }


        ' The collapsed column starts at an absolute width of 0, so at first only the 215-wide
        ' expanded column takes up room. It carries a different Id from the expanded column.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                                         .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                        .Padding = New Padding(5, 0, 2, 10),
                                                        .WidthSizeType = SizeType.Absolute, .Width = 0})

        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41})
        ' The expand button is pinned at 30 wide, and the empty cell after it fills the rest of
        ' the row.
        sections(1).ViewColumns(1).ViewRows(0).ViewCells = New List(Of ViewCell) From
        {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
            New ViewCell()
        }
        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100})
        ' The collapsed filter label sits in a 100-high row at a fixed width of 36.
        sections(1).ViewColumns(1).ViewRows(1).ViewCells = New List(Of ViewCell) From
                {
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                }
        ' No width is set on the content column.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The Grid tab is docked here, before the tab dock is placed in the content cell below.
        ' Each call to CreateScreen docks another grid panel under the same name.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        sections(1).ViewColumns(2).AddViewRow(New ViewRow())
        sections(1).ViewColumns(2).ViewRows(0).ViewCells = New List(Of ViewCell) From
        {
            New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
        }

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Wraps the shared grid in one section, one column and one row, each sized at 100 percent. The
    ''' 6 of bottom padding on the cell keeps the grid off the panel's lower edge.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The panel is given a scroll minimum of 935 by 200 with AutoScroll switched on.
        Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks twelve filter fields in one column, each as a group of three rows: a 23-high label
    ''' row, a 29-high control row and an empty 12-high spacer row. Group k therefore has its label
    ''' in row 3k and its control in row 3k+1.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        Dim sections As New List(Of ViewSection)
        ' The 20 of top padding separates the first field from the filter title row placed above
        ' it in CreateScreen.
        sections.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox})
        ' Spacer rows get no cells, which is why the next label index jumps from 1 to 3.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteNoFilterTextBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteNoFilterTextBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteByUIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteByUIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        ' Example of the index rule: the status filter is group k = 3, so its label is row 9 and
        ' its combo box is row 10.
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteStatusIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteStatusIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VehicleModelIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VehicleModelIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductionYearFilterTextBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductionYearFilterTextBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CabTypeIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(22).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CabTypeIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(24).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BuildTypeIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(25).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BuildTypeIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(27).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndClientIDFilterComboBox_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(28).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndClientIDFilterComboBox})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The date range fields are groups 10 and 11, so the From picker uses rows 30 and 31 and
        ' the To picker uses rows 33 and 34.
        sections(0).ViewColumns(0).ViewRows(30).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteDateFromFilterDatePicker_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(31).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteDateFromFilterDatePicker})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(33).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteDateToFilterDatePicker_Label})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(34).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QuoteDateToFilterDatePicker})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' This is called after the thirty-six fixed rows (indexes 0 to 35). It uses AddRow with no
        ' argument, unlike the AddViewRow calls above.
        sections(0).ViewColumns(0).AddRow()
        ' The 768 equals the total of the thirty-six fixed row heights: 12 groups × (23 + 29 + 12)
        ' = 12 × 64. Adding or removing a field group changes that total without changing this
        ' number.
        Return New Panel(sections, 768)

    End Function
    ''' <summary>
    ''' Builds a single-cell panel around the report from Fields. DisplayReportReportPanel calls it
    ''' each time it runs, so every call yields a new panel.
    ''' </summary>
    Private Function GetReportReportPanel() As Panel
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection
        }
        sections(0).AddViewColumn(New ViewColumn())
        ' This cell sets Report instead of Control, so the report object is placed in the layout
        ' rather than a WinForms control.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Report = _cfg.Fields.Report_TabReport}}})
        Return New Panel(sections)
    End Function

End Class
End Namespace
