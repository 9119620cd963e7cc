' Builds a landscape A4 grid report of current stock, one row per record of the
' Movement_CurrentStock query. The constructor runs the query once with the caller's filters and
' throws if it fails, so a constructed object always holds successful data. GenerateReport then
' creates a fresh RalnoRoReport over that data and calls Movement_CurrentStockGrid. That method
' must run after _report is set, because it reads the page type from it before adding its grid as
' the report's only section.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Reports.CurrentStock.Excel
    ''' <summary>
    ''' RalnoRo Report <<Manage Stock>>in Excel
    ''' </summary>
    Public Class Report
        Implements Interfaces.IReport

#Region "Fields And Properties"

        'Passed in as contructor parametere
        Private ReadOnly _stockLocationID As Integer?
        ''' <summary>
        ''' The filters are nullable so a caller can leave any of them unset. They are read only in
        ''' the constructor, where they are handed to the query.
        ''' </summary>
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?

        ''' <summary>Case Insensitive text to be used in a search for the 'name' field in the dataset</summary>
        Private ReadOnly _dBSearchText As String

        ''' <summary>
        ''' Not ReadOnly: it stays Nothing until GenerateReport assigns it, and each later call
        ''' replaces it with a new report over the same cached data.
        ''' </summary>
        Private _report As RalnoRoReport
        ReadOnly Property DocumentFileName As String = "Manage Stock Report" Implements Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' Holds the query result fetched in the constructor. Its Data feeds both the report and
        ''' the grid section.
        ''' </summary>
        Private ReadOnly _movement_CurrentStockCacheItem As CacheItem

#End Region

#Region "Constructor"
        Public Sub New(StockLocationID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, DBSearchText As String)
            _stockLocationID = StockLocationID
            _productTypeID = ProductTypeID
            _productID = ProductID
            _dBSearchText = DBSearchText
            ' Arguments follow Get's positional order, not the constructor's: search text,
            ' Nothing, product, product type, then stock location.
            _movement_CurrentStockCacheItem = RENNONOR.DataLayer.Movement_CurrentStock.Get(_dBSearchText, Nothing, _productID, _productTypeID, _stockLocationID)

            ' Failing fast here means GenerateReport never has to check Success before reading
            ' Data.
            If Not _movement_CurrentStockCacheItem.Success Then
                Throw New CacheItemException(_movement_CurrentStockCacheItem, False)
            End If
        End Sub
#End Region

#Region "PDF Functions"

        ''' <summary>Returns an initialised and formatted RalnoRoReport object</summary>
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport

            ' A new report on every call, so calling GenerateReport twice yields two independent
            ' objects rather than one with duplicated sections.
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _movement_CurrentStockCacheItem.Data)

            Movement_CurrentStockGrid()

            Return _report

        End Function

        Private Sub Movement_CurrentStockGrid()

            ' The grid takes the same Data as the report and the report's page type, which is why
            ' _report must already be assigned; otherwise reading PageType fails on Nothing.
            Dim grid As New Sections.GridSection(_report.PageType, _movement_CurrentStockCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None,
                                                          countHeader:=False,
                                                          headerFontSize:=8,
                                                          hideColumnHeaders:=False,
                                                          rowStripeShading:=Nothing,
                                                          showGridLines:=False,
                                                          showGridHeaders:=False,
                                                          totalTextHeader:="Total",
                                                          totalRowHeight:=Nothing,
                                                          totalRowShadingColour:=Nothing)

            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.STOCKLOCATIONNAME,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                                    headerText:="Stock Location")

            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.PRODUCTTYPENAME,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                                    headerText:="Product Type")

            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.PRODUCTNAME,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                                    headerText:="Product")

            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.PRODUCTCODE,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                                    headerText:="Supplier Code")

            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.PRODUCTOPTIONNAME,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                                    headerText:="Product Option")

            ' Centred Bool column with a fixed default width of 60, as is the quantity column; the
            ' five text columns give no width and take the grid's default.
            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.ISCONSUMABLE,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Bool, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Centre,
                                                                    headerText:="Consumable?", defaultWidth:=60)


            ' The only column with a summary type, so it is the only one totalled. The n0 format
            ' rounds to whole numbers with group separators; for example, 12345 shows as 12,345 in
            ' a culture that groups by comma.
            grid.AddColumn(DAL.Silos.Movement_CurrentStock.Fields.STOCKQTY,
                                                                    RalnoRo.Reporting.Constants.ColumnType.Numeric, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right,
                                                                    headerText:="Stock" & vbNewLine & "Item Qty",
                                                                    defaultWidth:=60,
                                                                    format:="{0:n0}")

            ' Adds the finished grid as the report's single section, with a fixed-amount spacer.
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.FixedAmount)

        End Sub

#End Region

    End Class
End Namespace
