' Builds the stocktake details screen as a nested layout of sections, columns, rows and cells, and
' places controls that all come from the configuration's Fields object rather than being created
' here. CreateScreen assembles a fixed-height header with titles and three action buttons. It then
' builds a body split into an expanded filter column, a zero-width collapsed filter column and a
' content column that holds the tab dock. Private builders produce the panels that go into those
' places: the filter panel, the two grid tabs added during CreateScreen, and report panels that
' are added only when one of the Display methods is called. Initialise selects the Main tab, which
' is only put into the dock by CreateScreen, so the screen has to be created first.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms

Namespace Stocktake.Details
    ''' <summary>
    ''' Every method reads its controls, the tab dock and the report objects from the Configuration
    ''' given to the constructor, so one View works against exactly one Configuration.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and read by every builder; it is the only state the class
        ''' keeps.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The Main tab is only added to the dock inside CreateScreen, so calling this earlier asks
        ''' the tab control to select a tab it has not been given yet.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Each call builds a new panel through GetItemReportReportPanel and adds it under the
        ''' ItemReport name; nothing here checks whether that tab was added before, so repeated
        ''' calls hand the dock another panel each time.
        ''' </summary>
        Public Sub DisplayItemReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("ItemReport", GetItemReportReportPanel)
        End Sub

        ''' <summary>
        ''' Same pattern as the item report, for the TotalsReport tab built by
        ''' GetTotalsReportReportPanel.
        ''' </summary>
        Public Sub DisplayTotalsReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("TotalsReport", GetTotalsReportReportPanel)
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel of two sections: section 0 is the header and
        ''' section 1 is the body. Rows, columns and cells below are reached by index, so each index
        ''' depends on the order of the Add calls before it; inserting one earlier shifts every
        ''' later index.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section is fixed at 118 high; its three rows add up to 32 + 32 + 29 = 93,
            ' and the header column's 10 of top and bottom padding bring that to 113.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }
            '*********** HEADER **********
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor,
                .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)})

            ' ROW 1
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})
            ' Row 1 sizes the title label by percent at 100 next to a user info label fixed at 300
            ' wide.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})
            ' Because this cell is absolute and the title is percent, widening the window changes
            ' only the title's share of the row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300})

            ' ROW 2
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})
            ' Row 2 holds only the subtitle label at the full percent width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})

            ' ROW 3
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29})

            ' Row 3 lines up three action buttons, each fixed at 160 wide with 10 of right padding
            ' that spaces it from the next.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ConfirmStocktakeButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.DiscardStocktakeButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)})
            ' The padding is repeated on the last button too, so all three cells take 170 in total
            ' width each.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ViewStock_MovementButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)})
            ' A trailing cell with no control and default sizing follows the three fixed buttons,
            ' so whatever width it gets is blank space after them rather than a stretched button.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            '*********** BODY **********
            sections.Add(New ViewSection)
            ' The With block targets the body section, though the rows below still name
            ' sections(1) directly; both refer to the same object. Columns are added as expanded
            ' filter (index 0), collapsed filter (index 1) and content (index 2), and the
            ' ViewColumns indices used further down depend on that order.
            With sections(1)
                ' The expanded filter column is fixed at 215 wide in the header's colours. Its
                ' rows are: a 41-high ribbon with the filter label and a 30-wide collapse button,
                ' the filter panel row with no size settings, a 22-high validation label, and a
                ' 39-high row with Clear and Filter buttons split by an empty 10-wide spacer cell.
                .AddViewColumn(New ViewColumn With {
                               .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                               .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor,
                               .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor,
                               .WidthSizeType = SizeType.Absolute,
                               .Width = 215,
                               .Padding = New Padding(5, 0, 0, 10)
                               })

                ' FILTER RIBBON
                sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .Padding = New Padding(0, 0, 2, 0),
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 41,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton,
                                                                         .WidthSizeType = SizeType.Absolute, .Width = 30}}})
                ' FILTER 
                sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = GetFilterPanel()}}})
                ' VALIDATION
                sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 22,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

                ''FILTER BUTTONS
                sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .Padding = New Padding(5, 0, 10, 0),
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 39,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                      New ViewCell With {.WidthSizeType = SizeType.Absolute,
                                                                         .Width = 10},
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})


                ' The collapsed filter column starts at width 0, so only the expanded column shows
                ' when the screen is created; it holds the 30-wide expand button beside an empty
                ' cell.
                .AddViewColumn(New ViewColumn With {
                               .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                               .BackColor = ZALRONOR.Main.MAINFORMSV.ApplicationColor,
                               .ForeColor = ZALRONOR.Main.MAINFORMSV.ForeColor,
                               .Padding = New Padding(5, 0, 2, 10),
                               .WidthSizeType = SizeType.Absolute,
                               .Width = 0
                               })

                ' EXPAND BUTTON
                sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 41,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton,
                                                                            .WidthSizeType = SizeType.Absolute,
                                                                            .Width = 30},
                                                         New ViewCell
                                                      }})

                ' The collapsed filter label gets a cell 36 wide in a 100-high row, which can only
                ' be seen once the column has been given some width.
                sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 100,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                                         .WidthSizeType = SizeType.Absolute, .Width = 36}}})
                ' =====================================================================================================

                .AddViewColumn(New ViewColumn With {
                               .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                               })
                ' ===== TABS =====
                _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
                ' Main is added before StocktakeItem_Totals, and both are added before the tab
                ' dock is placed in the content column's single row. Every call to CreateScreen
                ' calls AddTabToTabDock for these two tabs again on the same dock from the
                ' configuration.
                _cfg.Fields.Tabs.AddTabToTabDock("StocktakeItem_Totals", GetStocktakeItem_TotalsPanel)
                ' ================

                '*********** TAB DOCK *************
                sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                                                      .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            End With

            ' The finished panel carries the SCREEN_PANEL Id, next to the HEADER_PANEL, filter and
            ' CONTENT_PANEL Ids set on its parts above.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}


        End Function

        ''' <summary>
        ''' Builds the Main tab: a percent-sized section with the stocktake item grid above a fixed
        ''' strip holding Cancel and Save.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The first section is sized by percent, so it takes the height the fixed 35-high
            ' button section below leaves it.
            Dim sections = New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid fills its cell at 100 percent, inset by the column's 10 on each side and 6
            ' more below it so it does not touch the button strip.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeItemGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})

            ' The button strip is 35 high and holds a 30-high row, leaving 5 unused within the
            ' strip.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' This empty cell comes before the two fixed 100-wide buttons, so any width it takes
            ' sits to their left.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                         .Control = _cfg.Fields.MainCancelButton,
                                         .WidthSizeType = SizeType.Absolute,
                                         .Width = 100,
                                         .Padding = New Padding(0, 0, 10, 0)})
            ' Save comes after Cancel and keeps the same 10 of right padding, so the two buttons
            ' sit the same distance apart and from the edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.MainSaveButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 10, 0)})

            ' With AutoScroll on and a minimum of 935 by 240, a tab area smaller than that scrolls
            ' instead of squeezing the grid and buttons below that size.
            Return New Panel(sections) With {
                                            .AutoScrollMinSize = New Size(935, 240),
                                            .AutoScroll = True
                                            }
        End Function
        ''' <summary>
        ''' Same grid layout as the Main tab but for the totals grid and without a button strip; its
        ''' minimum scroll height is 200 rather than the Main tab's 240.
        ''' </summary>
        Private Function GetStocktakeItem_TotalsPanel() As Panel
            Dim sections = New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeItem_TotalsGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})

            ' Keeps the same 935 minimum width as the Main tab, so switching between the two tabs
            ' does not change where horizontal scrolling begins.
            Return New Panel(sections) With {
                                            .AutoScrollMinSize = New Size(935, 200),
                                            .AutoScroll = True
                                            }
        End Function

        ''' <summary>
        ''' Builds the controls that fill the FILTER_PANEL row of the expanded column:
        ''' label-over-combo pairs for StockLocationID, ProductTypeID, ProductID and CountByUID,
        ''' then two label-beside-checkbox rows, each group followed by a 12-high spacer.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            ' initialise the Panel's sections list, and instantiate the Panel
            Dim sections = New List(Of ViewSection) From {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}
            ' A single section with 20 of top padding and a single column with 5 of right padding
            ' hold every row, so the filters stack in the order they are added.
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            ' =====================================================================================================

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationIDFilterComboBox}}})
            ' Spacer rows carry no cells; their only effect is a 12-high gap between filter
            ' groups.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})
            ' Each combo group is a 23-high label row directly over a 29-high control row, so a
            ' group takes 23 + 29 + 12 = 64 with its spacer.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CountByUIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CountByUIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})
            ' Checkbox rows put the label and a 13-wide checkbox side by side in one 29-high row
            ' instead of stacking the label above the control.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsNotEmptyLocationFilterCheckBox_Label},
                                                                                           New ViewCell With {.Control = _cfg.Fields.IsNotEmptyLocationFilterCheckBox,
                                                                                                              .WidthSizeType = SizeType.Absolute,
                                                                                                              .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsNotAsPlannedFilterCheckBox_Label},
                                                                                           New ViewCell With {.Control = _cfg.Fields.IsNotAsPlannedFilterCheckBox,
                                                                                                              .WidthSizeType = SizeType.Absolute,
                                                                                                              .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12})

            ' A last row is added through AddRow rather than AddViewRow, with no cells or sizing
            ' given.
            sections(0).ViewColumns(0).AddRow()

            ' 338 equals the sum of the fixed row heights above: four groups of 23 + 29 + 12 = 256
            ' plus two of 29 + 12 = 82. The number is written out rather than computed from the
            ' rows, so changing a row height does not change it.
            Return New Panel(sections, 338)

        End Function

        ''' <summary>
        ''' Wraps the item report in a single section, column, row and cell with no sizing set; the
        ''' cell takes the report through its Report property instead of Control. A new Panel is
        ''' built on every call.
        ''' </summary>
        Private Function GetItemReportReportPanel() As Panel

            Dim s = New List(Of ViewSection) From {New ViewSection}
            s(0).AddViewColumn(New ViewColumn)
            s(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.ItemReport_TabReport}}})
            Return New Panel(s)

        End Function
        ''' <summary>
        ''' Same single-cell wrapper as the item report panel, for the totals report object.
        ''' </summary>
        Private Function GetTotalsReportReportPanel() As Panel

            Dim s = New List(Of ViewSection) From {New ViewSection}
            s(0).AddViewColumn(New ViewColumn)
            s(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.TotalsReport_TabReport}}})
            Return New Panel(s)

        End Function

    End Class
End Namespace
