' Builds an A4 landscape stock target report as a single grid of current stock requirement rows.
' The constructor stores the seven filters, fetches the matching rows through the data layer at
' once and throws if that fetch fails, so an instance only exists with loaded data. GenerateReport
' then creates the report object over that data and calls the grid builder, which needs the report
' to exist already for its page type and to attach its section. Of the eighteen columns only the
' estimated cost is summed.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Reports.StockTarget.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Variables "

        ''' <summary>
        ''' Set afresh on each GenerateReport call and Nothing before the first one;
        ''' Movement_CurrentStockReqGrid reads it, so that method must run only after the report has
        ''' been created.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        ''' <summary>
        ''' Nullable filters, passed unchanged (Nothing included) to the data fetch in the
        ''' constructor and not read again after that.
        ''' </summary>
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _jobID As Integer?
        ''' <summary>
        ''' Flags fixed at construction and forwarded with the other filters to the data fetch;
        ''' nothing else in the class uses them.
        ''' </summary>
        Private ReadOnly _isConsumable As Boolean
        Private ReadOnly _isPurchaseReq As Boolean

#Region " Cache Items "

        ''' <summary>
        ''' Holds the fetched rows; its Data feeds both the report and the grid section, and its
        ''' Success flag is checked once in the constructor.
        ''' </summary>
        Private ReadOnly _movement_CurrentStockReqCacheItem As DAL.Framework.CacheItem

#End Region

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Initialised to a constant, so every filter combination produces the same document name.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Stock Target Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

        Sub New(ProductTypeID As Integer?, ProductID As Integer?, SupplierID As Integer?, ClientID As Integer?, JobID As Integer?, IsConsumable As Boolean, IsPurchaseReq As Boolean)

            _productTypeID = ProductTypeID
            _productID = ProductID
            _supplierID = SupplierID
            _clientID = ClientID
            _jobID = JobID
            _isConsumable = IsConsumable
            _isPurchaseReq = IsPurchaseReq
            ' Get takes its arguments in a different order from this constructor, client first and
            ' supplier last; five of them are Integer?, so a swapped pair would still compile, and
            ' the positions must be kept matched to the Get signature.
            _movement_CurrentStockReqCacheItem = Helpers.RENNONOR.DataLayer.Movement_CurrentStockReq.Get(_clientID, _isConsumable, _isPurchaseReq, _jobID, _productID, _productTypeID, _supplierID)

            ' Throwing here aborts construction, so GenerateReport never runs against a failed
            ' fetch; the cache item itself is handed to the exception.
            If Not _movement_CurrentStockReqCacheItem.Success Then
                Throw New Structures.CacheItemException(_movement_CurrentStockReqCacheItem, False)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' A new report is built on every call, so calling GenerateReport twice yields two
            ' separate reports over the same already-fetched rows.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _movement_CurrentStockReqCacheItem.Data)
            ' Must follow the assignment above, because the grid reads _report.PageType and adds
            ' itself to _report.
            Movement_CurrentStockReqGrid()

            Return _report

        End Function

        Private Sub Movement_CurrentStockReqGrid()

            ' The grid draws from the same row data as the report, uses the report's page type and
            ' a black border, and receives "Total" as its final argument.
            Dim Movement_CurrentStockReqGridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _movement_CurrentStockReqCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.Black, False, 8, False, Nothing, False, False, "Total")
            ' Text columns are left aligned and numeric ones right aligned; the last number on
            ' each call is the column width, here 120, with 265 for the product name the widest.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.ProductTypeName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Type", "", Nothing, 120)
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.ProductName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product", "", Nothing, 265)
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.ProductOptionName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Product Option", "", Nothing, 170)
            ' The ProductCode field is shown under the header "Supplier Code".
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.ProductCode, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Supplier Code", "", Nothing, 120)
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.IsConsumable, RalnoRo.Reporting.Constants.ColumnType.Bool, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Consumable?", "", Nothing, 90)
            ' "{0:###,0.##}" groups thousands and shows at most two decimals, dropping trailing
            ' zeros: 1234.5 shows as 1,234.5 and 1200 as 1,200; vbNewLine splits the header over
            ' two lines.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.TargetQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Target" & vbNewLine & "Qty", "", Nothing, 50, Nothing, Nothing, "{0:###,0.##}")
            ' Unlike its neighbours this column keeps at most one decimal: 2.24 shows as 2.2.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.BOMQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "BOM" & vbNewLine & "Qty", "", Nothing, 50, Nothing, Nothing, "{0:###,0.#}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.StockQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Stock Qty", "", Nothing, 50, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.UnAllocatedAvailableQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Unallocated" & vbNewLine & "Stock Qty", "", Nothing, 75, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.PurchaseQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Pending" & vbNewLine & "Purchase Qty", "", Nothing, 60, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.REQItemQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Required" & vbNewLine & "Purchase Qty", "", Nothing, 60, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.UsedQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Used" & vbNewLine & "Prod Qty", "", Nothing, 50, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.PendingQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Pending" & vbNewLine & "Prod Qty", "", Nothing, 60, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.ProjectedStockQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Projected" & vbNewLine & "Stock Qty", "", Nothing, 60, Nothing, Nothing, "{0:###,0.##}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.SupplierName, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Preferred Supplier", "", Nothing, 200)
            ' "{0:n0}" rounds to a whole number with group separators: 1500.6 shows as 1,501.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.BatchSize, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Batch Size", "", Nothing, 50, Nothing, Nothing, "{0:n0}")
            ' "{0:c2}" formats as currency with two decimals, using the current culture's symbol
            ' and layout.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.BatchPrice, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Batch Price", "", Nothing, 50, Nothing, Nothing, "{0:c2}")
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.REQBatchQty, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Req Batch" & vbNewLine & "Qty", "", Nothing, 50, Nothing, Nothing, "{0:n0}")
            ' The only column given ColumnSummaryType.Sum, so estimated cost is the one figure
            ' totalled across the rows; every other column uses None.
            Movement_CurrentStockReqGridSection.AddColumn(DAL.Silos.Movement_CurrentStockReq.Fields.LinePrice, RalnoRo.Reporting.Constants.ColumnType.Decimal2, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Estimated" & vbNewLine & "Cost", "", Nothing, 65, Nothing, Nothing, "{0:c2}")
            ' The section is attached only after all its columns have been added.
            _report.AddSection(Movement_CurrentStockReqGridSection)

        End Sub

    End Class

End Namespace
