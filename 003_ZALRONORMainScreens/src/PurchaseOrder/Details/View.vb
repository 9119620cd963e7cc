' Builds the WinForms layout for a purchase-order details screen by arranging controls that
' already exist on the configuration's Fields object into nested sections, columns, rows and
' cells. CreateScreen assembles the outer screen: a coloured header band with titles and action
' buttons, and a content area that hosts a tab dock. It fills that dock with five tab panels, each
' built by its own private Get…Panel function. Initialise selects the "Main" tab, which
' CreateScreen adds, so CreateScreen has to run first. DisplayReportReportPanel adds a "Report"
' tab on demand, separate from the fixed five.
Imports ZALRONOR.Common.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout

Namespace PurchaseOrder.Details

    ''' <summary>
    ''' Creates no controls of its own. It only decides where the controls exposed by the
    ''' configuration's Fields are placed and how much space each one gets.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control, label, grid, button and the tab dock used below; set once in
        ''' the constructor and only read afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stores the configuration as given; nothing is built here, so no layout exists until
        ''' CreateScreen is called.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Brings the "Main" tab to the front; the tab name must match the key passed to
        ''' AddTabToTabDock in CreateScreen.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Builds a new report panel on each call and docks it under the "Report" key. Unlike the
        ''' five tabs in CreateScreen, it is added only when this method is invoked.
        ''' </summary>
        Public Sub DisplayReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("Report", GetReportReportPanel())
        End Sub

        ''' <summary>
        ''' Returns the whole screen as two stacked sections. The first is a fixed 118 px header and
        ''' the second is a content section holding the tab dock. Calling it also registers the five
        ''' standard tabs on the shared tab dock as a side effect.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Header section has an absolute height, so it keeps its 118 px whatever the window
            ' size. Its three rows take 32 + 32 + 29 = 93 px and the column padding 10 + 10 = 20
            ' px, 113 px of the 118.
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            ' The single header column carries the HEADER_PANEL id and the application's own back
            ' and fore colours, so the whole band is tinted. The 10 px padding on every side keeps
            ' the labels and buttons off its edges.
            panelLayout(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Row 0 pairs the title with the user-info label. The title cell is Percent 100, so it
            ' takes whatever width the fixed 300 px user-info cell leaves.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            ' Row 1 holds only the subtitle, stretched across the full width by its Percent 100
            ' cell.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            panelLayout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Row 2 is the 29 px toolbar row; its height matches the 29 px input rows used in the
            ' tab panels.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Four action buttons sit side by side at fixed widths of 160, 160, 160 and 164 px,
            ' 644 px in total. Each has 10 px right padding to separate it from the next.
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AddPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CancelPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PendingPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.EditPurchaseOrder_ProcessButton, .WidthSizeType = SizeType.Absolute, .Width = 164, .Padding = New Padding(0, 0, 10, 0)})
            ' Trailing cell with no control or size set; it follows the buttons so they stay
            ' grouped at the start of the row.
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            ' Content section is created without a height size type, unlike the 118 px header, so
            ' its height is left to the layout's default. It is the part meant to take the screen
            ' area below the header.
            panelLayout.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' The CONTENT_PANEL id marks this column as the screen's content area, distinct from
            ' the HEADER_PANEL column above.
            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The five tabs are added in this order, which is the order they are docked. Each
            ' Get…Panel call builds a fresh panel from the shared Fields controls. "Main" must
            ' stay among them because Initialise selects it by that name.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderLine", GetPurchaseOrderLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("StockAllocation", GetStockAllocationPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderLine_Delivery", GetPurchaseOrderLine_DeliveryPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderCreditLine", GetPurchaseOrderCreditLinePanel())

            ' The tab dock control itself is placed last, in a single cell that fills the content
            ' column's only row. By this point all five tabs are already on the dock.
            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The outer LayoutPanel is tagged with the SCREEN_PANEL id, alongside the HEADER_PANEL
            ' and CONTENT_PANEL ids used for the header and content columns.
            Return New LayoutPanel(panelLayout) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Main tab has three columns in one full-height section plus a 35 px footer with Cancel
        ''' and Save. Column 0 (650 px) holds the order header fields, column 1 (500 px) the money
        ''' and quantity totals, and column 2 is a Percent 100 spacer.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel


            ' The single body section is Percent 100, so it gets all height the 35 px footer
            ' section added later does not use.
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            'Header

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 650, .Padding = New Padding(10, 10, 10, 10)})

            ' Rows 0 to 6 are fixed 29 px, each with a 150 px label and a Percent 100 value cell.
            ' Every cell has 6 px bottom padding to space rows apart.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' In this first row the order number and order date share one line. The two Percent
            ' 100 cells split whatever the 150 px and 80 px label cells leave.
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The date label gets 15 px left padding to separate it from the order-number box just
            ' before it.
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.OrderStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseByUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseByUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' The scheduled delivery date is the only date picker in this column; the other value
            ' cells are text boxes.
            panelLayout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ScheduledDeliveryDateTimeDateTimePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ScheduledDeliveryDateTimeDateTimePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LastDeliveryDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.LastDeliveryDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DeliveryLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DeliveryLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Rows 7 and 8 are both Percent 100, so the public and private notes boxes share the
            ' height left after the seven 29 px rows, 7 × 29 = 203 px. The note boxes grow and
            ' shrink with the panel while the other rows stay fixed.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PublicNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PublicNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Same percent weight as the public-notes row above; the two note areas are sized
            ' alike.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PrivateNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PrivateNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            'Column 2

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            ' Column 1 row 0 is a heading row with no input controls, only the exclusive-of-VAT
            ' heading label.
            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' Empty 80 px cell matching the 80 px label cells of rows 1 to 4. This puts the
            ' heading at an 80 px offset, over the 150 px value boxes below it.
            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 80})

            ' Heading cell is 120 px wide, inside the 150 px value-box width of the rows beneath.
            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ExcVAT_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            ' Percent 100 filler takes the rest of the row so the heading keeps its left-hand
            ' position.
            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' Rows 1 to 3 each pair an amount with a quantity: an 80 px label and a 150 px amount
            ' box, then a 170 px quantity label with 15 px left padding and a Percent 100 quantity
            ' box.
            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.GoodsExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.GoodsExcVATTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

            ' The 15 px left padding separates the quantity pair from the amount box on the same
            ' line; the same pattern repeats in rows 2 and 3.
            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(15, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreditExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreditExcVATTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalCreditItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(15, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalCreditItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DeliveryExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DeliveryExcVATTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalDeliveryItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(15, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalDeliveryItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' The total row has an amount but no matching quantity, so the quantity half is
            ' replaced by the filler cell below.
            panelLayout(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TotalExcVATTextBox, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})

            ' Filler in place of a quantity pair, keeping the total box at the same left position
            ' as the amounts above it.
            panelLayout(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})


            ' Column 2 has no controls. Being Percent 100, it absorbs the width beyond the 650 +
            ' 500 px fixed columns, so those two stay fixed size when the panel widens.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' Empty full-size cell, giving the spacer column a single row that fills it.
            panelLayout(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' Footer section fixed at 35 px with one 30 px row, leaving 5 px spare.
            panelLayout.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' The leading cell has no control and no size, and it comes before Cancel and Save.
            ' The two 100 px buttons therefore follow it at the end of the row, with 10 px right
            ' padding each.
            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            ' AutoScrollMinSize width 1150 equals the fixed columns 650 + 500. The height is 447
            ' and AutoScroll is switched on.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Purchase-order line tab: a 39 px toolbar section of four fixed buttons and a spacer, a
        ''' full-height grid section, and a 35 px footer with Cancel and Save.
        ''' </summary>
        Private Function GetPurchaseOrderLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' Two sections are created up front; the footer is appended later as index 2, so
            ' section indices here are 0 toolbar, 1 grid, 2 footer.
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Each toolbar button gets its own 191 px column with 10 px padding. The first three
            ' buttons are 171 px wide, so each fills its column minus 10 + 10 px padding: 171 + 20
            ' = 191.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 191, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_AddPurchaseOrderLineButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 191, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_AddProductButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 0, 6)})


            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 191, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_UpdateSupplierPricesButton, .WidthSizeType = SizeType.Absolute, .Width = 171, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 191, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(3).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' This button's cell is 191 px, the full column width, where the three buttons before
            ' it use 171 px.
            panelLayout(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_ViewSupplierProductButton, .WidthSizeType = SizeType.Absolute, .Width = 191, .Padding = New Padding(0, 0, 0, 6)})

            ' Column 4 is a Percent 100 spacer; the four fixed columns take 4 × 191 = 764 px and
            ' it takes the rest.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(4).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(4).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' Grid column and row are both Percent 100, so the line grid fills all space between
            ' the toolbar and the footer.
            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Footer appended as section 2, after the two sections created at the start.
            panelLayout.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            panelLayout(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            panelLayout(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' As in the main tab, an unsized empty cell comes before the 100 px Cancel and Save
            ' buttons so they sit after it in the row.
            panelLayout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            panelLayout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            panelLayout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            ' Same 1150 px minimum width as the main tab, with a smaller 356 px minimum height.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 356), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Stock allocation tab: a 68 px filter section with a spacer on the left and a 500 px
        ''' filter column on the right, then a full-height grid. There is no Save/Cancel footer,
        ''' unlike the main and line tabs.
        ''' </summary>
        Private Function GetStockAllocationPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 68},
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Percent 100 spacer column comes first, so the fixed 500 px filter column is placed
            ' after it at the right-hand side.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})


            ' The filter column uses the same 150 px label plus Percent 100 value pattern as the
            ' main tab's header fields.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' Two stacked 29 px filter rows, one for job and one for product, each a label and a
            ' combo box.
            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockAllocation_JobIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockAllocation_JobIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockAllocation_ProductIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockAllocation_ProductIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Grid column and row are Percent 100 so the allocation grid takes all height below
            ' the filter section.
            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StockAllocationGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Minimum scroll size 1150 by 258.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 258), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Delivery tab: a 39 px toolbar holding one button, a spacer and a delivery-status filter,
        ''' then a full-height grid. There is no footer.
        ''' </summary>
        Private Function GetPurchaseOrderLine_DeliveryPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' 200 px button column holding a 160 px button, so 40 px of the column is left over
            ' after the button.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_Delivery_ViewStock_MovementButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' Percent 100 spacer between the button and the filter, so the button stays at the
            ' left and the filter at the right.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})


            ' The status filter column is 500 px with the 150 px label and Percent 100 combo
            ' pattern used by the other filters.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            panelLayout(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Grid fills the rest of the panel through Percent 100 column, row and cell sizes.
            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_DeliveryGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Minimum scroll size 1150 by 229, the same as the credit-line tab below.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 229), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Credit-line tab follows the delivery tab's shape: a 39 px toolbar with one 160 px button
        ''' in a 200 px column, a Percent 100 spacer, and a full-height grid. It has no filter and
        ''' no footer.
        ''' </summary>
        Private Function GetPurchaseOrderCreditLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' With no filter column, this spacer runs to the right edge after the button column.
            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelLayout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            panelLayout(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelLayout(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelLayout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PurchaseOrderCreditLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Same 1150 by 229 minimum scroll size as the delivery tab, whose section sizes it
            ' matches.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 229), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Report tab content: one section, one column and one row holding a single cell. The cell
        ''' is filled through its Report property rather than Control, unlike every other cell in
        ''' this view.
        ''' </summary>
        Private Function GetReportReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' The section, column and row have no size settings, unlike the tab panels above.
            Dim panelLayout = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection()
            }

            panelLayout(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            ' The cell's ViewCells list is set directly in the row initializer, the same style
            ' CreateScreen uses for the tab-dock cell.
            panelLayout(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Report = _cfg.Fields.Report_TabReport}}})

            ' Returned without AutoScroll or a minimum scroll size, unlike the five panels built
            ' for CreateScreen.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(panelLayout)
        End Function

    End Class

End Namespace
