' Builds a landscape A4 document for one purchase order, its order lines and its credit lines. The
' constructor loads all three data sets at once and throws if a load fails or if the order lookup
' does not give a single row. It then reads the confirmed flag, which picks "purchase order" or
' "quote" wording for the title, the file name and the summary labels. GenerateReport must be
' called after construction. It creates the report and adds sections in a fixed order: header and
' footer, addresses, summary, line grid, then credit grid. All the private builders write into the
' shared _report field.
Imports ZALRONOR.Common.DAL
Imports System.Drawing
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Global.ZALRONOR.Common.Reports.PurchaseOrder.Custom
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it, so any section builder called earlier
        ''' would fail on a null reference. Each call of GenerateReport replaces it with a new
        ''' report.
        ''' </summary>
        Private _report As RalnoRoReport
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
        Private ReadOnly _reportTitle As String
        ''' <summary>
        ''' Declared nullable but filled from Field(Of Boolean), so after construction it always has
        ''' a value. In the If operator a Nothing value would count as False.
        ''' </summary>
        Private ReadOnly _isConfirmed As Boolean?

        Private ReadOnly _purchaseOrderCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _purchaseOrderLine_ListCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _purchaseOrderCreditLineCacheItem As DAL.Framework.CacheItem

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Main sub which gathers the information and invokes the report generation methods
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Public Sub New(ByVal purchaseOrderID As Integer)
            'Retrieve necessary data
            _purchaseOrderCacheItem = DataLayer.PurchaseOrder.Get(purchaseOrderID)
            ' Failed loads and wrong row counts raise the same exception type; only the Boolean
            ' argument tells them apart.
            If Not _purchaseOrderCacheItem.Success Then Throw New CacheItemException(_purchaseOrderCacheItem, False)
            ' This check guarantees that Rows(0), read in the code below, exists and is the
            ' order's only row.
            If Not _purchaseOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_purchaseOrderCacheItem, True)

            'Retrieve necessary data
            _purchaseOrderCreditLineCacheItem = DataLayer.PurchaseOrderCreditLine.Get(Nothing, purchaseOrderID)
            ' Only success is checked here, so an order with no credit lines is accepted and
            ' produces a grid with no data rows.
            If Not _purchaseOrderCreditLineCacheItem.Success Then Throw New CacheItemException(_purchaseOrderCreditLineCacheItem, False)

            ' Filtered only by purchaseOrderID with the other arguments unset. As with credit
            ' lines, an empty result is accepted.
            _purchaseOrderLine_ListCacheItem = DataLayer.PurchaseOrderLine_List.[Get](Nothing, Nothing, False, purchaseOrderID, Nothing, Nothing)
            If Not _purchaseOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_purchaseOrderLine_ListCacheItem, False)

            ' Field(Of Boolean) throws InvalidCastException on a database null, so an order with
            ' no ISCONFIRMED value fails construction here.
            _isConfirmed = _purchaseOrderCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED)
            ' True gives "PURCHASE ORDER" and False gives "QUOTE". The header section reuses this
            ' value.
            _reportTitle = If(_isConfirmed, "PURCHASE ORDER", "QUOTE")
            ' For example, an unconfirmed order whose number text is "PO123" gives "QUOTE_PO123".
            ' A null number text formats as empty, giving "QUOTE_".
            DocumentFileName = String.Format("{0}_{1}", _reportTitle, _purchaseOrderCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT))
        End Sub

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Generate the report document
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' The report is built on the order table, and every section reads _report.PageType, so
            ' all sections share the A4 landscape layout.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _purchaseOrderCacheItem.Data)

            ' Sections are added in call order, so moving a call changes where that block appears
            ' in the document.
            HeaderFooterSection()

            PurchaseOrder_DeliverySection()
            PurchaseOrderSection()

            PurchaseOrderLineGrid()
            PurchaseOrderCreditLineGrid()

            Return _report
        End Function

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Generate the header / footer of the report
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Private Sub HeaderFooterSection()
            ' The header uses the title chosen in the constructor, so it reads "QUOTE" for
            ' unconfirmed orders.
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, False))

            _report.AddFooterSection(CustomCommon.StandardFooter(True, False, False, False))
        End Sub

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Purchase Order / Delivery
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Private Sub PurchaseOrder_DeliverySection()
            ' Both address columns read from the same single order row. The second column is added
            ' after the first, so it follows it on the page.
            Dim sectionList As New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, Nothing, 20, PrintLabels:=False, ShowHeading:=False)
            ' Unlike the second column, this column passes a second width argument.
            Dim column = sectionList.NewColumn(80, 220, initialVerticalSpace:=30)
            Dim column2 = sectionList.NewColumn(80, initialVerticalSpace:=30)
            With column
                .AddItem("SUPPLIER:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERTOADDRESSTEXT)
            End With

            With column2
                .AddItem("DELIVER TO:", DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERDELIVERYADDRESSTEXT)
            End With

            ' The small spacer separates the address block from the summary block that follows.
            _report.AddSection(sectionList, SpacerType.Small)
        End Sub

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Purchase Order Summary
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Private Sub PurchaseOrderSection()
            Dim sectionList As New ListSection(_report.PageType, _purchaseOrderCacheItem.Data, Nothing, 20, PrintLabels:=False, ShowHeading:=False)

            Dim column = sectionList.NewColumn(180, initialVerticalSpace:=30)
            With column
                ' This item names no field, so it prints only text. Its black background with
                ' white text makes it the heading bar of the summary.
                .AddItem(If(_isConfirmed, "PURCHASE ORDER SUMMARY", "QUOTE SUMMARY"), Colours:=True, BackColor:=Color.Black, ForeColor:=Color.White, BorderBackColor:=Color.Black, BorderForeColor:=Color.White)
                .AddItem(If(_isConfirmed, "Purchase Order No", "Quote No"), DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
                .AddItem(If(_isConfirmed, "Purchase Order Raised By:", "Quote Raised By:"), DAL.Silos.PurchaseOrder.Fields.PURCHASEBYUSERDISPLAYNAME)
                ' Shows the order date only. The scheduled delivery item below also shows the time
                ' in 24-hour form.
                .AddItem(If(_isConfirmed, "Purchase Order Date:", "Quote Date:"), DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME, formatString:="{0:dd MMM yyyy}")
                .AddItem(If(_isConfirmed, "Scheduled Delivery:", "Estimated Delivery"), DAL.Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATETIME, formatString:="{0:dd MMM yyyy HH:mm}")
                ' The c2 format prints the current culture's currency symbol with two decimals.
                ' These totals are read as stored and are not computed from the line grid.
                .AddItem("Goods Total:", DAL.Silos.PurchaseOrder.Fields.GOODSEXCVAT, formatString:="{0:c2}")
                .AddItem("Delivery Cost:", DAL.Silos.PurchaseOrder.Fields.DELIVERYEXCVAT, formatString:="{0:c2}")
                .AddItem("Total Value:", DAL.Silos.PurchaseOrder.Fields.TOTALEXCVAT, formatString:="{0:c2}")
                .AddItem("Notes:", DAL.Silos.PurchaseOrder.Fields.PUBLICNOTES)
            End With

            _report.AddSection(sectionList, SpacerType.Small)
        End Sub

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Purchase Order Lines
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Private Sub PurchaseOrderLineGrid()
            ' The "Total" footer shows sums only for the columns given ColumnSummaryType.Sum
            ' below.
            Dim section As New GridSection(_report.PageType, _purchaseOrderLine_ListCacheItem.Data, AbstractBorderType.TopBottomHeaderAll, addColumnHeadingSpace:=False, 8, ShowHeading:=False, columnTotalFooter:="Total")
            section.AddColumn(PurchaseOrderLine_List.Fields.PRODUCTNAME, ColumnType.Text, Nothing, Nothing, "Product")
            section.AddColumn(PurchaseOrderLine_List.Fields.PRODUCTCODE, ColumnType.Text, Nothing, Nothing, "Supplier Code", columnWidth:=120)
            section.AddColumn(PurchaseOrderLine_List.Fields.PRODUCTNOTES, ColumnType.Text, Nothing, Nothing, "Description")
            section.AddColumn(PurchaseOrderLine_List.Fields.PRODUCTOPTIONNAME, ColumnType.Text, Nothing, Nothing, "Option", columnWidth:=120)
            ' Batch size has no summary type, so it is left out of the footer while batch quantity
            ' is summed. The n0 format shows whole numbers with group separators.
            section.AddColumn(PurchaseOrderLine_List.Fields.BATCHSIZE, ColumnType.Text, Nothing, Nothing, "Batch Size", columnWidth:=60, columnFormatString:="{0:n0}")
            section.AddColumn(PurchaseOrderLine_List.Fields.BATCHQTY, ColumnType.Text, ColumnSummaryType.Sum, Nothing, "Batch Qty", columnWidth:=60, columnFormatString:="{0:n0}")
            ' The vbCrLf splits the header text over two lines to fit the narrow 60-wide column.
            section.AddColumn(PurchaseOrderLine_List.Fields.BATCHPRICE, ColumnType.Text, ColumnSummaryType.Sum, Nothing, $"Batch{vbCrLf}Price", columnWidth:=60, columnFormatString:="{0:c2}")
            section.AddColumn(PurchaseOrderLine_List.Fields.LINEPRICE, ColumnType.Text, ColumnSummaryType.Sum, Nothing, $"Line{vbCrLf}Price", columnWidth:=60, columnFormatString:="{0:c2}")
            _report.AddSection(section, SpacerType.Small)
        End Sub

        '''------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Purchase Order Credit Lines
        ''' </summary>
        '''------------------------------------------------------------------------------------------
        Private Sub PurchaseOrderCreditLineGrid()
            ' Same grid setup as the order lines, except that borders are drawn only around the
            ' heading.
            Dim section As New GridSection(_report.PageType, _purchaseOrderCreditLineCacheItem.Data, AbstractBorderType.HeadingOnly, addColumnHeadingSpace:=False, 8, ShowHeading:=False, columnTotalFooter:="Total")
            ' This is the only column here without a fixed width. The other three are set to 90
            ' each.
            section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITITEMSUMMARYTEXT, ColumnType.Text, Nothing, Nothing, "CREDIT ITEMS", footerButton:=True)
            section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITITEMQTY, ColumnType.Text, ColumnSummaryType.Sum, Nothing, "Credit Qty (items)", columnWidth:=90, columnFormatString:="{0:n0}")
            section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITITEMPRICE, ColumnType.Text, ColumnSummaryType.Sum, Nothing, "Item Credit", columnWidth:=90, columnFormatString:="{0:c2}")
            ' As in the order line grid, the footer sums the item and line credit columns as well
            ' as the quantity.
            section.AddColumn(PurchaseOrderCreditLine.Fields.CREDITLINEPRICE, ColumnType.Text, ColumnSummaryType.Sum, Nothing, "Line Credit", columnWidth:=90, columnFormatString:="{0:c2}")
            _report.AddSection(section, SpacerType.Small)
        End Sub

    End Class
End Namespace
