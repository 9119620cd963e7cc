' Builds the WinForms layout for the purchase-order delivery list screen out of nested sections,
' columns, rows and cells, each cell holding a control read from the shared configuration's
' Fields. CreateScreen assembles a fixed-height header band above a body with three columns: an
' expanded filter column, a collapsed filter column that starts at zero width, and a content
' column whose tab dock hosts the grid panel. Initialise selects the "Grid" tab that CreateScreen
' adds to the dock, so it belongs after screen creation. DisplayCheckInSheetReportPanel adds a
' separate "CheckInSheet" tab holding a report whenever it is called.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports ViewConstants = RalnoRo.WinForms.Constants.View

Namespace PurchaseOrder_Delivery.List
    Public Class View

        ''' <summary>
        ''' Every control, the tab dock and the report placed in the layout are read from this
        ''' configuration's Fields, so the view arranges existing controls and only creates layout
        ''' panels and empty spacer cells.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The "Grid" tab is only added inside CreateScreen, so that method has to run before this
        ''' one.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' A new report panel is built on each call and handed to AddTabToTabDock under the same
        ''' "CheckInSheet" name; what a repeated call does with an existing tab is up to that
        ''' method.
        ''' </summary>
        Public Sub DisplayCheckInSheetReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("CheckInSheet", GetCheckInSheetReportPanel())
        End Sub

        ''' <summary>
        ''' The header rows add up to 32 + 32 + 29 = 93 pixels inside a section fixed at 118 pixels,
        ''' so changing a row height here may also need the section height adjusted.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim vSections As New List(Of ViewSection) From
                {
                    New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
                }

            ' In the first header row the title label stretches to 100 percent while the user info
            ' label keeps a fixed 300 pixels beside it.
            vSections(0).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            vSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The third header row holds only an empty cell, keeping 29 pixels of blank space
            ' under the subtitle.
            vSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)


            ' The body section gets no height settings, unlike the header, so its size comes from
            ' the layout's defaults.
            vSections.Add(New ViewSection)
            vSections(1).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            vSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41})
            ' The filter heading has no width set and sits beside the collapse button, which is
            ' fixed at 30 pixels.
            vSections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                        New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                        }
            ' This row carries the FILTER_PANEL id and holds the field stack built by
            ' GetFilterPanel.
            vSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = ViewConstants.FILTER_PANEL})
            vSections(1).ViewColumns(0).ViewRows(1).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}

            vSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22})
            vSections(1).ViewColumns(0).ViewRows(2).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}

            vSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39})
            ' The middle cell has no control and only provides a 10-pixel gap between the clear
            ' and filter buttons.
            vSections(1).ViewColumns(0).ViewRows(3).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}

            ' With a width of 0 this collapsed column takes no space when the screen is first
            ' built, so only the 215-pixel expanded column shows.
            vSections(1).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            vSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41})
            vSections(1).ViewColumns(1).ViewRows(0).ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                        New ViewCell()
                        }

            vSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100})
            ' The collapsed label gets a fixed 36-pixel cell inside a 100-pixel row.
            vSections(1).ViewColumns(1).ViewRows(1).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}

            vSections(1).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.CONTENT_PANEL})
            ' The grid tab is registered on the dock before the dock is placed in its cell below;
            ' Initialise selects this tab by name.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            vSections(1).ViewColumns(2).AddViewRow(New ViewRow)
            ' The tab dock is the only cell in the content column, so every tab, including the
            ' later check-in sheet, shows in this space.
            vSections(1).ViewColumns(2).ViewRows(0).ViewCells = New List(Of ViewCell) From {{New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}}

            Return New LayoutPanel(vSections) With {.Id = ViewConstants.SCREEN_PANEL}

        End Function

        Private Function GetGridPanel() As Panel
            Dim vSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
                }
            vSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            vSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll on and a minimum scroll size of 935 by 200, a smaller visible area
            ' gets scroll bars instead of shrinking the grid further.
            Return New Panel(vSections) With {
                    .AutoScrollMinSize = New Size(935, 200),
                    .AutoScroll = True
                }
        End Function

        ''' <summary>
        ''' Each filter takes a 23-pixel label row, a 29-pixel input row and a 12-pixel spacer row,
        ''' so the four filters fill 4 × 64 = 256 pixels below the 20-pixel top padding.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim vSections As New List(Of ViewSection) From {
                New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
                }

            vSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            vSections(0).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterComboBox_Label}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vSections(0).ViewColumns(0).ViewRows(1).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterComboBox}}

            ' Spacer rows have no cells yet still take an index, which is why the label rows that
            ' follow sit at indexes 3, 6 and 9; inserting a row here shifts every later index.
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            vSections(0).ViewColumns(0).ViewRows(3).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vSections(0).ViewColumns(0).ViewRows(4).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            vSections(0).ViewColumns(0).ViewRows(6).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker_Label}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vSections(0).ViewColumns(0).ViewRows(7).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            vSections(0).ViewColumns(0).ViewRows(9).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker_Label}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vSections(0).ViewColumns(0).ViewRows(10).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker}}

            vSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


            ' A final row with no size settings is added after the last spacer, below the date
            ' filters.
            vSections(0).ViewColumns(0).AddRow()

            Return New Panel(vSections, 297)

        End Function

        ''' <summary>
        ''' The only cell here sets Report rather than Control, so the tab shows the check-in sheet
        ''' report directly.
        ''' </summary>
        Private Function GetCheckInSheetReportPanel() As Panel
            Dim vSections As New List(Of ViewSection) From {New ViewSection()}
            vSections(0).AddViewColumn(New ViewColumn)
            vSections(0).ViewColumns(0).AddViewRow(New ViewRow)
            vSections(0).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {{New ViewCell With {.Report = _cfg.Fields.CheckInSheet_TabReport}}}
            Return New Panel(vSections)
        End Function

    End Class
End Namespace
