' Builds the WinForms layout for the return-to-stock details screen out of RalnoRo sections,
' columns, rows and cells, placing controls and a report that _cfg.Fields already holds instead of
' creating them. CreateScreen stacks a 118 pixel header band above a body with three columns: an
' expanded filter column, a collapsed filter column and a tab-dock content column. While building
' the body it registers the "Main" tab, so Initialise, which selects that tab, expects
' CreateScreen to have run first. DisplayReportReportPanel adds a "Report" tab to the same dock
' whenever it is called.
Namespace ReturnToStockList.Details
Public Class View

    ''' <summary>
    ''' Shared configuration whose Fields supply every label, button, grid, filter input, tab dock
    ''' and report that this view arranges.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; nothing is laid out until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' Selects the "Main" tab that CreateScreen adds to the tab dock.
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    Public Sub DisplayReportReportPanel()
        ' A new report panel is built on every call and passed to the tab dock under the "Report"
        ' name.
        _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel)
    End Sub


    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' The header height is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93 pixels,
        ' and the column's 10 pixel top and bottom padding bring that to 113.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
        New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

        ' The header has a single column tagged HEADER_PANEL and takes its colours from the
        ' application theme.
        sections(0).AddViewColumn(
            New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        ' Rows are added through the With shorthand, but cells are reached by the full index path.
        ' ViewRows(0), (1) and (2) follow the order of the AddViewRow calls, so reordering the
        ' rows means updating those indexes.
        With sections(0).ViewColumns(0)
            .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes the remaining width at 100 percent. The user info label beside it is
            ' fixed at 300 pixels.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The action row holds four fixed 160 pixel buttons, each with 10 pixels of right
            ' padding, which adds up to 4 × 160 = 640 pixels of button width.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConfirmStockReturnButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DiscardStockReturnButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ViewStock_MovementButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ViewJobProductButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})

            ' add dummy cell to ensure all right aligned controls display correctly
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

        End With

        ' The body section sets no height, unlike the fixed 118 pixel header above it.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

        With sections(1)

            '0 column
            .AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})


            ' The expanded filter column is 215 pixels wide. Its first row places the filter label
            ' beside a 30 pixel collapse button.
            sections(1).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

            ' This row holds the panel built by GetFilterPanel. It is the only row in this column
            ' without a fixed height; the fixed rows around it total 41 + 22 + 39 = 102 pixels.
            sections(1).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetFilterPanel()}}})

            ' This is a 22 pixel row reserved for the filter validation message.
            sections(1).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

            ' The clear and filter buttons sit on either side of an empty 10 pixel cell that acts
            ' as a gap between them.
            sections(1).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            '1 column
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

            ' The collapsed filter column was declared with an absolute width of 0. Its first row
            ' holds a 30 pixel expand button followed by an empty filler cell.
            sections(1).ViewColumns(1).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New RalnoRo.WinForms.Layout.Views.ViewCell()}})

            ' The collapsed filter label sits in a 36 pixel wide cell in a 100 pixel tall row.
            sections(1).ViewColumns(1).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            '2 (tabs) column
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' GetMainPanel is evaluated here, so the grid and the Save and Cancel buttons are laid
            ' out again on each CreateScreen call. The "Main" tab is registered before the dock
            ' itself is placed in column 2.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)

            ' Index 2 depends on the expanded and collapsed filter columns being added first.
            .ViewColumns(2).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

        End With

        ' The whole screen is returned as one layout panel tagged SCREEN_PANEL, holding the header
        ' and body sections.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function
  

    ''' <summary>
    ''' Lays out the "Main" tab. The return-to-stock grid fills a section at 100 percent height,
    ''' above a fixed 35 pixel button strip.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        With sections(0)

            '0 column
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid's cell is 100 percent wide, with 6 pixels of bottom padding that separate
            ' it from the button strip.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductionListItem_ReturnToStockGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The new section is added while the With target is still sections(0), so it has to be
            ' reached below by its index, sections(1).
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)

            With sections(1).ViewColumns(0)
                .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})

                ' The empty leading cell comes before the two fixed 100 pixel buttons. This
                ' matches the dummy cell the header uses for its right-aligned buttons.
                sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
                sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            End With

        End With
        ' Scrolling is enabled with a minimum content size of 935 by 80 * 3 = 240 pixels.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(935, 80 * 3), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' The filter inputs are stacked as label and control pairs, first the product type combo box
    ''' and then the search text box. Each pair is 23 + 29 pixels and is followed by a 12 pixel
    ''' spacer row.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
        }

        With sections(0)

            '0 column
            '(container) row
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})

            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})

            ' This is an empty 12 pixel spacer row with no cells.
            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})

            sections(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})

            sections(0).ViewColumns(0).AddViewRow(
            New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})


            ' The final row is added with no size or cells, after all the fixed rows.
            sections(0).ViewColumns(0).AddRow()

        End With

        ' The 128 passed here equals the fixed row heights above: 23 + 29 + 12 + 23 + 29 + 12 =
        ' 128. If rows are added or resized, this number needs to stay in step with them.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 128, Nothing)

    End Function
  
    ''' <summary>
    ''' The report tab is one section, column, row and cell. The cell carries Report_TabReport
    ''' through its Report property rather than Control.
    ''' </summary>
    Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {New RalnoRo.WinForms.Layout.Views.ViewSection()}
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)

        With sections(0).ViewColumns(0)
            .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Report = _cfg.Fields.Report_TabReport}}})
        End With

        ' Nothing is passed as the second argument, as it is for the screen panel in CreateScreen.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing)

    End Function
End Class
End Namespace
