' Builds the WinForms layout for a list screen from controls already held in the Configuration's
' Fields. The screen has a fixed header band, a filter area with expanded and collapsed forms, and
' a content area whose tab dock holds a "Grid" tab. CreateScreen puts the whole tree together from
' sections, columns, rows and cells, calling GetFilterPanel and GetGridPanel for the two nested
' panels. Initialise selects the "Grid" tab, which only CreateScreen adds to the dock, so it
' assumes CreateScreen has already run.
Namespace StockAllocation_Available.List
Public Class View
    ''' <summary>
    ''' Every control this view places comes from _cfg.Fields. The view only arranges them, so those
    ''' controls must exist before CreateScreen is called.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Brings the grid tab to the front. The "Grid" tab is registered by CreateScreen, so this
    ''' depends on that call happening first.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub
    ''' <summary>
    ''' Builds two sections: a header with a fixed height, then a section of three side-by-side
    ''' columns (expanded filter, collapsed filter, content). Cells are reached by position, so each
    ''' ViewColumns(n) and ViewRows(n) index must match the order of the preceding Add calls.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The header's three rows take 32 + 32 + 29 = 93 pixels, and the column's top and bottom
        ' padding take 20 more, which fits inside the 118 given here.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes 100 percent of the width left over, so the user info label keeps its
        ' fixed 300 pixels and the title grows or shrinks with the window.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' This cell has no control, so the 29-pixel third row is empty space under the subtitle.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)


        ' This section carries no height settings, unlike the header. It holds the expanded
        ' filter, collapsed filter and content columns, added in that order as ViewColumns(0), (1)
        ' and (2).
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
        ' The expanded filter column is a fixed 215 pixels wide. It shares the header's back and
        ' fore colours, so the filter strip matches the header band.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41})
        ' The label fills the row, and the collapse button keeps a fixed 30-pixel cell at its
        ' right.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}})
        ' This row has no height settings and is tagged with the FILTER_PANEL Id. It holds the
        ' panel of filter controls built below.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL})
        ' GetFilterPanel runs here, during CreateScreen, so all filter combo boxes and the search
        ' text box must already exist in _cfg.Fields.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22})
        sections(1).ViewColumns(0).ViewRows(2).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39})
        ' Clear and Filter buttons are separated by a 10-pixel cell with no control.
        sections(1).ViewColumns(0).ViewRows(3).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}})

        ' The collapsed filter column starts at width 0, so only the expanded column takes space
        ' when the screen is first built.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41})
        ' The expand button takes 30 pixels, and the second cell, with no control, takes the rest
        ' of the row.
        sections(1).ViewColumns(1).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New RalnoRo.WinForms.Layout.Views.ViewCell})
        sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100})
        ' The collapsed filter label sits in a 36-pixel-wide cell inside a 100-pixel-high row.
        sections(1).ViewColumns(1).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}})

        ' The content column sets no width. The two filter columns have fixed widths (215 and 0),
        ' and this column has none of its own.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' GRID
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' The grid panel is added to the dock as the "Grid" tab before the dock is placed. The
        ' layout cell holds the whole TabDock rather than the grid itself.
        sections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow)
        sections(1).ViewColumns(2).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})

        ' The outer panel is tagged with the SCREEN_PANEL Id, the same way the header, filter and
        ' content columns are tagged with their own constants.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function
    ''' <summary>
    ''' Wraps the grid in one section, one column and one row, each sized to 100 percent, so the
    ''' grid fills the tab page. The column has 10-pixel padding on all sides, and the grid cell
    ''' adds 6 pixels at the bottom.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' With AutoScroll on, a minimum scroll area of 935 by 200 means a smaller tab page shows
        ' scroll bars rather than squeezing the grid below that size.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function
    ''' <summary>
    ''' Stacks five filters, each as a 23-pixel label row, a 29-pixel input row and a 12-pixel
    ''' spacer row with no cells. Because the spacer rows still use up indices, the labels land at
    ''' rows 0, 3, 6, 9 and 12 and the inputs at 1, 4, 7, 10 and 13. Inserting a filter shifts every
    ''' later index.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The 20-pixel top padding sets the first label apart from the collapse button row above
        ' it.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}})

        ' Spacer rows get no ViewCells list and only add the 12-pixel gap.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox_Label}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.JobIDFilterComboBox}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(12).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(13).ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)(New RalnoRo.WinForms.Layout.Views.ViewCell() {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' A last row with no size or cell settings follows the fifth 12-pixel spacer.
        sections(0).ViewColumns(0).AddRow()

        ' The 320 passed here equals the fixed rows above: five groups of 23 + 29 + 12 = 64, and 5
        ' × 64 = 320. The 20-pixel top padding is not part of that sum, so adding or resizing a
        ' filter row changes the total.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 320)
    End Function
End Class
End Namespace
