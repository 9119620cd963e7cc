' Builds a one-grid landscape report of purchase order lines that match the filters given to the
' constructor. The constructor does the only data fetch: it passes the nine filters to the
' analysis data call and throws at once if the returned cache item is not successful.
' GenerateReport then wraps that cache item's Data in a new A4 landscape RalnoRoReport. It calls
' PurchaseOrderLine_AnalysisGrid, which reads _report.PageType and the same Data to build the grid
' section and appends it to _report. As a result, GenerateReport has to assign _report before the
' grid is built.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces

Namespace Global.ZALRONOR.Common.Reports.PurchaseOrderAnalysis.Excel

  Public Class Report
    Implements IReport

#Region "Public Members"

    ''' <summary>
    ''' The value is fixed and does not change with any of the filters.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Purchase Order Analysis Report" Implements IReport.DocumentFileName

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Stays Nothing until GenerateReport runs, and each call to GenerateReport replaces it with a
    ''' new report.
    ''' </summary>
    Private _report As RalnoRoReport
    ''' <summary>
    ''' The filter fields are read only inside the constructor, where they are forwarded to the data
    ''' call. A Nothing value is passed on unchanged.
    ''' </summary>
    Private ReadOnly _purchaseOrderNo As Integer?
    Private ReadOnly _supplierID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _orderFromDate As Date?
    Private ReadOnly _orderToDate As Date?
    Private ReadOnly _deliveryFromDate As Date?
    Private ReadOnly _deliveryToDate As Date?
    Private ReadOnly _orderStatusID As Integer?

    ''' <summary>
    ''' Holds the single fetch made at construction. The report and its grid both take their rows
    ''' from this Data, so repeated GenerateReport calls reuse the same rows and do not query again.
    ''' </summary>
    Private ReadOnly _purchaseOrderLine_AnalysisCacheItem As CacheItem

#End Region

#Region "Constructors"

    Public Sub New(ByVal PurchaseOrderNo As System.Nullable(Of Integer), ByVal SupplierID As System.Nullable(Of Integer), ByVal ProductTypeID As System.Nullable(Of Integer), ByVal ProductID As System.Nullable(Of Integer), ByVal OrderFromDate As System.Nullable(Of Date), ByVal OrderToDate As System.Nullable(Of Date), ByVal DeliveryFromDate As System.Nullable(Of Date), ByVal DeliveryToDate As System.Nullable(Of Date), ByVal OrderStatusID As System.Nullable(Of Integer))
      _purchaseOrderNo = PurchaseOrderNo
      _supplierID = SupplierID
      _productTypeID = ProductTypeID
      _productID = ProductID
      _orderFromDate = OrderFromDate
      _orderToDate = OrderToDate
      _deliveryFromDate = DeliveryFromDate
      _deliveryToDate = DeliveryToDate
      _orderStatusID = OrderStatusID

      ' The data call takes the filters in a different order from the constructor. Several of them
      ' share a type: four are Date? and five are Integer?. Swapping two of the same type would
      ' still compile, so any change here has to be checked against the Get signature.
      _purchaseOrderLine_AnalysisCacheItem = RENNONOR.DataLayer.PurchaseOrderLine_Analysis.Get(_deliveryFromDate, _deliveryToDate, _orderFromDate, _orderToDate, _orderStatusID, _productID, _productTypeID, _purchaseOrderNo, _supplierID)
      ' Throwing here means that an object which finishes construction always holds a successful
      ' cache item, and GenerateReport relies on that without checking again.
      If Not _purchaseOrderLine_AnalysisCacheItem.Success Then
        Throw New CacheItemException(_purchaseOrderLine_AnalysisCacheItem, False)
      End If

    End Sub

#End Region

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      ' This has to be assigned before the grid call below, because the grid builder reads
      ' _report.PageType.
      _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _purchaseOrderLine_AnalysisCacheItem.Data)

      ' Adds the only section the report contains.
      PurchaseOrderLine_AnalysisGrid()

      Return _report

    End Function

    Private Sub PurchaseOrderLine_AnalysisGrid()

      ' The grid is bound to the same Data object as the report, and "Total" is the only text
      ' label given among the constructor's positional arguments.
      Dim PurchaseOrderLine_Analysis_Grid As New GridSection(_report.PageType, _purchaseOrderLine_AnalysisCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.FlatBorder, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

      ' Each AddColumn call passes the field name, column type, summary type, alignment, header
      ' and width. A vbCrLf inside a header splits the heading text over two lines.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.PURCHASEORDERLINENOTEXT, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "PO" & vbCrLf & "Line No", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.SUPPLIERNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Supplier", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' Uses a custom .NET date pattern of two-digit day, abbreviated month name, four-digit year
      ' and 24-hour time. The month name follows the current culture, even though the column is
      ' declared as a StringColumn.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.ORDERDATETIME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Order Date", "", Nothing, 80, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.SCHEDULEDDELIVERYDATETIME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Delivery Date", "", Nothing, 80, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.PRODUCTTYPENAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Type", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.PRODUCTNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.PRODUCTOPTIONNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Option", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' This is the only BooleanColumn in the grid.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.ISCONSUMABLE, RalnoRo.Reporting.Constants.ColumnType.BooleanColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Consumable?", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' With "{0:n0}", a value of 1234.6 is shown as "1,235", rounded to a whole number and
      ' grouped according to the current culture.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.BATCHSIZE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Batch" & vbCrLf & "Size", "", Nothing, 80, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' This is one of four columns that request ColumnSummaryType.Sum, together with ITEMQTY,
      ' LINEPRICE and TOTALLINEPRICE. With "{0:###,0.###}", 1234.5 shows as "1,234.5", 2 shows as
      ' "2" and 0.1234 shows as "0.123".
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.BATCHQTY, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Center, "Batch" & vbCrLf & "Qty", "", Nothing, 80, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' "{0:c2}" formats the value as currency in the current culture with two decimal places. The
      ' column requests no sum.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.BATCHPRICE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Batch" & vbCrLf & "Price", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.ITEMQTY, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Center, "Item" & vbCrLf & "Qty", "", Nothing, 80, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.ITEMPRICE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Item Price", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.DELIVERYITEMPRICE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Delivery" & vbCrLf & "Item Price", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' Both line price columns request Sum, whereas the per-batch and per-item price columns
      ' above use None.
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.LINEPRICE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Center, "Total Line" & vbCrLf & "Price", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.TOTALLINEPRICE, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Center, "Line Price" & vbCrLf & "Inc Delivery", "", Nothing, 80, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      PurchaseOrderLine_Analysis_Grid.AddColumn(PurchaseOrderLine_Analysis.Fields.ORDERSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "PO Status", "", Nothing, 80, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

      ' This is the only section added, so the report holds just this grid followed by a large
      ' spacer.
      _report.AddSection(PurchaseOrderLine_Analysis_Grid, RalnoRo.Reporting.Constants.SpacerType.LargeSpacer)

    End Sub

  End Class

End Namespace
