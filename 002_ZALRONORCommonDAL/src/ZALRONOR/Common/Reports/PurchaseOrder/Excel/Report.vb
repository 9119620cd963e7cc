' Produces a landscape A4 purchase-order listing rendered as a single grid. The constructor stores
' the optional filters and fetches the matching list at once, throwing if the fetch fails, so an
' instance only exists with data loaded. GenerateReport builds the report over that data and must
' create _report before PurchaseOrder_ListGrid runs, since the grid reads its page type and adds
' itself to it.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Reports.PurchaseOrder.Excel
    Public Class Report
Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Class Variables"
        ''' <summary>
        ''' Stays Nothing until GenerateReport runs; each call replaces it with a new report.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        ''' <summary>
        ''' The filters are nullable and passed unchanged to the list fetch.
        ''' </summary>
        Private ReadOnly _purchaseorderNo As Integer?
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _purchaseByUID As Integer?
        Private ReadOnly _orderStatusID As Integer?
        Private ReadOnly _orderFromDate As Date?
        Private ReadOnly _orderToDate As Date?
        Private ReadOnly _deliveryFromDate As Date?
        Private ReadOnly _deliveryToDate As Date?
        ''' <summary>
        ''' Filled once in the constructor and read by both GenerateReport and the grid, so both
        ''' render the same rows.
        ''' </summary>
        Private ReadOnly _purchaseOrder_ListCacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

#End Region

#Region "IReport Interface"
        ''' <summary>
        ''' The file name is fixed text and does not reflect the filters.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Purchase Orders Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(PurchaseorderNo As Integer?, SupplierID As Integer?, ByVal PurchaseByUID As Integer?, ByVal OrderStatusID As Integer?, ByVal OrderFromDate As Date?, ByVal OrderToDate As Date?, ByVal DeliveryFromDate As Date?, ByVal DeliveryToDate As Date?)
            _purchaseorderNo = PurchaseorderNo
            _supplierID = SupplierID
            _purchaseByUID = PurchaseByUID
            _orderStatusID = OrderStatusID
            _orderFromDate = OrderFromDate
            _orderToDate = OrderToDate
            _deliveryFromDate = DeliveryFromDate
            _deliveryToDate = DeliveryToDate
            ' The fetch takes its arguments in a different order from the constructor: delivery
            ' dates, order dates, a False flag, status, buyer, order number, supplier.
            _purchaseOrder_ListCacheItem = Helpers.RENNONOR.DataLayer.PurchaseOrder_List.Get(_deliveryFromDate, _deliveryToDate, _orderFromDate, _orderToDate, False, _orderStatusID, _purchaseByUID, _purchaseorderNo, _supplierID)
            ' Throwing here means a failed fetch never reaches GenerateReport.
            If Not _purchaseOrder_ListCacheItem.Success Then Throw New Structures.CacheItemException(_purchaseOrder_ListCacheItem, False)

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _purchaseOrder_ListCacheItem.Data)

            PurchaseOrder_ListGrid()
            Return _report
        End Function

#End Region

#Region "Render Methods"
        Private Sub PurchaseOrder_ListGrid()
            ' The report's page type is passed on so the grid lays out for the landscape page.
            Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _purchaseOrder_ListCacheItem.Data)

            ' Add the columns
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.PURCHASEORDERNOTEXT, heading:="PO No")
            ' Only the two date columns get an explicit width; the format shows day, short month
            ' name, four-digit year and 24-hour time.
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.ORDERDATETIME, alignment:=RalnoRo.Reporting.Constants.AlignmentH.Center, heading:="Order Date ", width:=140, dataFormatString:="{0:dd MMM yyyy HH:mm}")
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.SUPPLIERNAME, heading:="Supplier")
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.DELIVERYLOCATIONNAME, heading:="Delivery Location")
            ' vbNewLine splits the heading over two lines.
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.PURCHASEBYUSERINITIALS, heading:="Purchase" + vbNewLine + "By")
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.SCHEDULEDDELIVERYDATETIME, alignment:=RalnoRo.Reporting.Constants.AlignmentH.Center, heading:="Scheduled" + vbNewLine + "Delivery Date", width:=140, dataFormatString:="{0:dd MMM yyyy HH:mm}")
            grid.AddColumn(DAL.Silos.PurchaseOrder_List.Fields.ORDERSTATUSNAME, heading:="Order Status")

            ' Add the grid section to the report
            _report.AddSection(grid)

        End Sub


#End Region

    End Class
End Namespace
