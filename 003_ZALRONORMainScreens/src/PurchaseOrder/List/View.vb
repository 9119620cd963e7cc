Namespace PurchaseOrder.List

    ''' <summary>
    ''' Arranges the purchase order list screen into sections, columns, rows and cells. Every
    ''' control it places comes from _cfg.Fields.
    ''' </summary>
    Public Class View

#Region "Public Interface"

        ''' <summary>
        ''' config must not be Nothing. Every creator method reads _cfg.Fields, which would then
        ''' throw a NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

        ''' <summary>
        ''' Selects the Grid tab, which exists only after CreateScreen has added it to the tab dock.
        ''' </summary>
        Public Sub Initialise()

            'Select the Grid tab
            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' GetReportReportPanel builds a new panel on every call, and each call passes it to the
        ''' tab dock under the name "Report".
        ''' </summary>
        Public Sub DisplayReportReportPanel()

            'Add the Report tab to the Tab Dock in order to display it on the user screen
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel)

        End Sub

#End Region

#Region "Creator Methods"
        'This region is where you build up the sections that make up the screen

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            'The list of ViewSection encapsulates the states that the units belonging to it can adopt.
            'All the units within a list section occupy the same portion of the screen.
            Dim viewSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            ' Sections, columns and rows are reached by position (.Item(1), ViewColumns(2),
            ' ViewRows(2)), so each index depends on the order of the Add calls before it.
            ' Inserting anything earlier shifts every later index. The header rows total 32 + 32 +
            ' 29 = 93 px, and with 10 px top and bottom padding that is 113 px, which fits inside
            ' the fixed 118 px section height.
            With viewSections
                'HEADER PANEL - always exists
                '=============================================
                'The Header Section occupies the top of the screen
                'The Header section height is fixed.
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})

                'The List of View Columns hold the fields that will potentially be visible to the user.
                'To begin with, there is a single fixed column holding the Header Panel
                'This column always exists thus it is also fixed.
                .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = Global.ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = Global.ZALRONOR.Main.MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})


                'The figures are: Section > Column > Row.
                'For the Header Panel we need to add Rows within the Header Column

                'Add rows to the HeaderPanel to accomodate the 2 lines of text you see in the header and the button below them.
                'Note that rows can have explicit sizes or take the remaining space
                'Explicit widths/heights are set in Absolute units (Pixels) or Percent.

                'The first view cell pretty much takes up all the space but reserves 300 pixels to the right hand edge of the screen.
                'Note this column is part of the HeaderPanel and of the same height

                'Add the Title Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})

                ' The title cell is added before the user info cell. This puts the title on the
                ' left and the 300 px user info label on the right of the same 32 px row.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
                'Add the UserInfo Label
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})

                'Add the Second Line of Text
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})

                'Add the SubTitle Label
                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

                'Add the Add Purchase Order Button
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' The button keeps a fixed 160 px width with 10 px right padding. The empty cell
                ' after it takes the rest of the row, which keeps the button at the left at its
                ' set width.
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.AddPurchaseOrderButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
                'This dummy cell takes up the remaining space to the right of the Button
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

                'MIDDLE SECTION PANEL - this is the part of the screen in dynamic
                '=================================================================
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

                'The 1st column houses the FILTER PANEL - Note 1 expandable row between fixed rows.
                .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = Global.ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = Global.ZALRONOR.Main.MAINFORMSV.ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})

                '1st fixed Row holds the FILTER label and the COLLAPSE button
                .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelExpandedFilterLabel}, _
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})

                '2nd Row holds the FILTER panel
                .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}}})

                '3rd fixed Row holds the VALIDATION label
                .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.Filter_ValidationLabel}}})

                '4th fixed row holds the Apply and Clear Buttons
                .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelClearButton}, _
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10}, _
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelFilterButton}}})

                'The 1st column can be fixed or collapsed. Collapsing it adds a thinner column containing just an Expand button
                .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = Global.ZALRONOR.Main.MAINFORMSV.ApplicationColor, .ForeColor = Global.ZALRONOR.Main.MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
                'First row will house the Expand button
                .Item(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}, _
                     New RalnoRo.WinForms.Layout.Views.ViewCell()}})

                'Second row will hold the collapsed FILTER label
                .Item(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})

                'The 3rd column occupies the remaining screen real estate and will hold the GRID
                .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

                ' The Grid tab is added here, inside CreateScreen, so Initialise must run after
                ' CreateScreen. The name "Grid" must match the name Initialise passes to
                ' SelectTab.
                [_cfg].Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())


                ' ViewColumns(2) is the content column only because it was added third, after the
                ' expanded filter column (index 0) and the collapsed filter column (index 1). The
                ' collapsed column starts at 0 px width, so at first the 215 px filter column sits
                ' beside the tab dock.
                .Item(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
                    {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.Tabs.TabDock}}})

            End With

            'Pass the list of sections to a Screen Panel
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' The Grid tab content is one section, column, row and cell, each at 100%. The grid fills
        ''' the tab apart from the 10 px column padding on every side and 6 px of extra bottom
        ''' padding on the cell.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            With viewSections

                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
                .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
                ' One Row across the screen
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            End With

            ' The panel is created with AutoScroll on and an AutoScrollMinSize of 935 x 200.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With { _
                .AutoScrollMinSize = New System.Drawing.Size(935, 200), _
                .AutoScroll = True _
            }
        End Function

        ''' <summary>
        ''' Each filter takes three fixed rows: a 23 px label, a 29 px control and a 12 px spacer,
        ''' so 64 px per filter. Seven filters give 7 × 64 = 448 px, plus the 20 px section top
        ''' padding, for 468 px. Adding or removing a filter changes that total by 64 px.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            With viewSections

                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
                .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

                ' PurchaseOrderNo & PurchaseorderNo_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.PurchaseorderNoFilterTextBox_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.PurchaseorderNoFilterTextBox}
}})
                ' This 12 px empty row separates one filter from the next label. Every group below
                ' repeats the same order of label, control and spacer, so the heights in the total
                ' stay the same per filter.
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' SupplierID & SupplierIDFilterComboBox_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.SupplierIDFilterComboBox_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.SupplierIDFilterComboBox}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' PurchaseByUID & PurchaseByUIDFilterComboBox_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.PurchaseByUIDFilterComboBox_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.PurchaseByUIDFilterComboBox}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' OrderStatusID & OrderStatusIDFilterComboBox_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderStatusIDFilterComboBox_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderStatusIDFilterComboBox}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' OrderFromDate & OrderFromDateFilterDatePicker_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderFromDateFilterDatePicker_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderFromDateFilterDatePicker}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' OrderToDate & OrderToDateFilterDatePicker_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderToDateFilterDatePicker_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.OrderToDateFilterDatePicker}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' DeliveryFromDate & DeliveryFromDateFilterDatePicker_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.DeliveryFromDateFilterDatePicker_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.DeliveryFromDateFilterDatePicker}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                ' DeliveryToDate & DeliveryToDateFilterDatePicker_Label
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.DeliveryToDateFilterDatePicker_Label}
}})

                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
{
    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = [_cfg].Fields.DeliveryToDateFilterDatePicker}
}})
                .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

                .Item(0).ViewColumns(0).AddRow()
            End With

            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, 512)
        End Function

#End Region

#Region "Report Methods"

        ''' <summary>
        ''' The Report tab content is one section, one column and one row holding a single cell.
        ''' That cell sets Report rather than Control, so it carries _cfg.Fields.Report_TabReport
        ''' instead of a WinForms control.
        ''' </summary>
        Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            'The list of ViewSection encapsulates the states that the units belonging to it can adopt.
            'All the units within a list section occupy the same portion of the screen.
            Dim viewSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {New RalnoRo.WinForms.Layout.Views.ViewSection}

            'The figures are: Section > Column > Row.

            'Add a column to latch onto for display
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            With viewSections(0).ViewColumns(0)
                Dim viewRow As RalnoRo.WinForms.Layout.Views.ViewRow
                viewRow = New RalnoRo.WinForms.Layout.Views.ViewRow()
                viewRow.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Report = [_cfg].Fields.Report_TabReport}}
                .AddViewRow(viewRow)
            End With

            'Return new panel for the screen
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections)

        End Function

#End Region

#Region "Pass in the Dependencies"

        ''' <summary>
        ''' Set only in the constructor. Because it is ReadOnly, every creator method works against
        ''' the same Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

    End Class

End Namespace
