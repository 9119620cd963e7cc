' Builds an A4 landscape stocktake report that lists individual stocktake item rows in a single
' grid. The constructor stores the filter values and fetches the matching rows once through the
' StocktakeItem data layer call. It throws a CacheItemException if that fetch reports failure, so
' no instance exists without a successful result. GenerateReport then creates a new RalnoRoReport
' over that data. It calls StocktakeItemGrid, which defines the columns and appends the grid as a
' section.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Data
Imports System.Drawing
Imports RalnoRo.Reporting.Elements

Namespace Global.ZALRONOR.Common.Reports.StockTakeItems.Excel
Public Class Report
    Implements IReport
#Region "Properties"
    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it; StocktakeItemGrid reads its PageType and adds
    ''' the grid to it, so that method only works after this assignment.
    ''' </summary>
    Private _report As RalnoRoReport
    ''' <summary>
    ''' The filter fields are read only in the constructor to build the data request; GenerateReport
    ''' reuses the stored result instead of fetching again.
    ''' </summary>
    Private ReadOnly _stockLocationID As Integer?
    Private ReadOnly _stocktakeID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _countByUID As Integer?
    Private ReadOnly _isNotEmptyLocation As Boolean
    Private ReadOnly _isNotAsPlanned As Boolean

    ''' <summary>
    ''' Fetched once in the constructor, so repeated GenerateReport calls show the same rows; its
    ''' Data is bound both to the report and to the grid.
    ''' </summary>
    Private ReadOnly _stocktakeItemCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Stocktake Report" Implements IReport.DocumentFileName
#End Region

    Public Sub New(StockLocationID As Integer?, StocktakeID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, CountByUID As Integer?, IsNotEmptyLocation As Boolean, IsNotAsPlanned As Boolean)
        Me._stockLocationID = StockLocationID
        Me._stocktakeID = StocktakeID
        Me._productTypeID = ProductTypeID
        Me._productID = ProductID
        Me._countByUID = CountByUID
        Me._isNotEmptyLocation = IsNotEmptyLocation
        Me._isNotAsPlanned = IsNotAsPlanned

        ' The arguments run in a different order from the constructor's parameters, with the
        ' count-by user first and the stocktake last. Several are Integer? of the same type, so
        ' swapping two positions would still compile but filter on the wrong field.
        _stocktakeItemCacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.Get(_countByUID, _isNotAsPlanned, _isNotEmptyLocation, _productID, _productTypeID, _stockLocationID, _stocktakeID)
        ' Failing here keeps GenerateReport from ever building over the Data of a failed result.
        If _stocktakeItemCacheItem.Success = False Then
            Throw New ZALRONOR.Common.Structures.CacheItemException(_stocktakeItemCacheItem, False)
        End If

    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        ' Each call replaces _report with a fresh report bound to the same cached data, so a
        ' report returned earlier is not changed by this class.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, Me._stocktakeItemCacheItem.Data)
        Call StocktakeItemGrid()
        Return _report
    End Function

    Private Sub StocktakeItemGrid()

        ' The grid is bound to the same Data as the report, with its summary row and summary
        ' column off and sorting disabled. The same is done per column below.
        Dim grid As GridSection = New GridSection(_report.PageType, Me._stocktakeItemCacheItem.Data, AbstractBorderType.ThinDarkBlue, isPaged:=False, borderMarging:=8,
                                    isPrintDefaultNoConfigMessage:=False, vPos:=Nothing, SummaryRow:=False, SummaryColumn:=False,
                                    SummaryString:="Total", summaryPos:=Nothing, BackcolorAlt:=Nothing, BackColor:=Nothing,
                                    Flex:=False, FontName:=Nothing, DoNotPrintEmptyRecord:=False, IsSortable:=False)


        ' The four ID columns use {0:n0}, which shows whole numbers with group separators and no
        ' decimals, e.g. 12345 becomes 12,345 in an English culture.
        grid.AddColumn(StocktakeItem.Fields.STOCKLOCATIONID, columntype:=ColumnType.dbInt, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Stock Location", columnFormat:="", link:=Nothing, _
                            width:=60, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:n0}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem.Fields.PRODUCTTYPEID, columntype:=ColumnType.dbInt, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Product Type", columnFormat:="", link:=Nothing, _
                            width:=60, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:n0}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem.Fields.PRODUCTID, columntype:=ColumnType.dbInt, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Product", columnFormat:="", link:=Nothing, _
                            width:=60, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:n0}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem.Fields.PRODUCTOPTIONID, columntype:=ColumnType.dbInt, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Product Option", columnFormat:="", link:=Nothing, _
                            width:=60, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:n0}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        ' The {0:###,0.###} format keeps grouping, at least one integer digit and up to three
        ' decimals, dropping trailing zeros: 1234.5 becomes 1,234.5 and 2.0 becomes 2. vbCrLf
        ' splits the header over two lines.
        grid.AddColumn(StocktakeItem.Fields.ACTUALITEMQTY, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Right, columnHeader:="Actual" & vbCrLf & "Item Qty", columnFormat:="", link:=Nothing, _
                            width:=90, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem.Fields.EXPECTEDITEMQTY, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Right, columnHeader:="Expected" & vbCrLf & "Items", columnFormat:="", link:=Nothing, _
                            width:=90, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem.Fields.ITEMQTYDIFFERENCE, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Right, columnHeader:="Difference" & vbCrLf & "(Items)", columnFormat:="", link:=Nothing, _
                            width:=90, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        ' Unlike every other column in this grid, Count By passes Nothing for both width and
        ' dataFormat.
        grid.AddColumn(StocktakeItem.Fields.COUNTBYUSERDISPLAYNAME, columntype:=ColumnType.dbString, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Count By", columnFormat:="", link:=Nothing, _
                            width:=Nothing, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:=Nothing, IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        ' The pattern gives a two-digit day, abbreviated month name, four-digit year and 24-hour
        ' hours and minutes.
        grid.AddColumn(StocktakeItem.Fields.COUNTDATETIME, columntype:=ColumnType.dbString, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Center, columnHeader:="Count Time", columnFormat:="", link:=Nothing, _
                            width:=140, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:dd MMM yyyy HH:mm}", IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)

        ' The grid is added only after all its columns are defined, and a horizontal line is
        ' requested as its spacer.
        Me._report.AddSection(grid, SpacerType.HorizontalLine)

    End Sub

End Class
End Namespace
