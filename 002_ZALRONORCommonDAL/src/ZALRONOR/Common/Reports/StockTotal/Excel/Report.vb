' Builds an A4 landscape total stock report as one grid over current total stock rows. The
' constructor takes five filters, fetches the rows through the data layer immediately and throws
' if the fetch fails. GenerateReport then wraps the fetched data in a new report and adds the
' grid, which needs that report for its page type and to attach itself. Total stock value and the
' three stock quantity columns are summed; the rest are not.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Reports.StockTotal.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Variables "

        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?
        ''' <summary>
        ''' Passed to the data fetch exactly as given; this class applies no trimming or check of
        ''' its own.
        ''' </summary>
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _hasUnAllocatedStock As Boolean
        Private ReadOnly _locationID As Integer?

#Region " Cache Items "

        ''' <summary>
        ''' Fetched once per instance and reused by every GenerateReport call, so a second call
        ''' reports the same rows rather than fetching again.
        ''' </summary>
        Private ReadOnly _movement_CurrentTotalStockCacheItem As DAL.Framework.CacheItem

#End Region

#End Region

#Region " Public Properties "

        Public ReadOnly Property DocumentFileName As String = "Total Stock Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

        Sub New(ProductTypeID As Integer?, ProductID As Integer?, DBSearchText As String, HasUnAllocatedStock As Boolean, LocationID As Integer?)

            _productTypeID = ProductTypeID
            _productID = ProductID
            _dBSearchText = DBSearchText
            _hasUnAllocatedStock = HasUnAllocatedStock
            _locationID = LocationID
            ' Argument order differs from the constructor: search text and the unallocated flag
            ' come first and the two product filters last, so positions must stay matched to the
            ' Get signature.
            _movement_CurrentTotalStockCacheItem = Helpers.RENNONOR.DataLayer.Movement_CurrentTotalStock.Get(_dBSearchText, _hasUnAllocatedStock, _locationID, _productID, _productTypeID)

            ' A failed fetch aborts construction, so no instance exists without loaded data.
            If Not _movement_CurrentTotalStockCacheItem.Success Then
                Throw New Structures.CacheItemException(_movement_CurrentTotalStockCacheItem, False)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' Must be assigned before the grid builder runs, since that method reads
            ' _report.PageType and calls _report.AddSection.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _movement_CurrentTotalStockCacheItem.Data)
            Movement_CurrentTotalStockGrid()

            Return _report

        End Function

        Private Sub Movement_CurrentTotalStockGrid()

            Dim Movement_CurrentTotalStockGridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _movement_CurrentTotalStockCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.Black, False, 8, False, Nothing, False, False, "Total")
            ' These four text columns use AddColumn's shorter form with no width or format, so
            ' whatever defaults AddColumn has for those apply to them.
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.ProductTypeName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Type")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.ProductName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.ProductCode, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Supplier Code")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.ProductOptionName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Option")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.IsConsumable, RalnoRo.Reporting.Constants.ColumnType.Bool, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Consumable?", "", Nothing, 60)
            ' Per-item value shown as currency with two decimals and given no summary, unlike the
            ' total value column beside it.
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.ItemCostPrice, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Item" & vbNewLine & "Stock Value", "", Nothing, 90, Nothing, Nothing, "{0:c2}")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.TotalStockValue, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Total" & vbNewLine & "Stock Value", "", Nothing, 90, Nothing, Nothing, "{0:c2}")
            ' "{0:n0}" rounds to a whole number with group separators, so 1500.6 shows as 1,501;
            ' the Sum summary totals the column across all rows.
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.StockQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Total" & vbNewLine & "Stock Qty", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.AllocatedStockQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Allocated" & vbNewLine & "Stock Qty", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
            Movement_CurrentTotalStockGridSection.AddColumn(DAL.Silos.Movement_CurrentTotalStock.Fields.UnAllocatedStockQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Un-allocated" & vbNewLine & "Stock Qty", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
            ' Attached only after all ten columns are added, which makes it the report's sole
            ' section.
            _report.AddSection(Movement_CurrentTotalStockGridSection)

        End Sub

    End Class

End Namespace
