' Builds an A4 landscape return-to-stock list. The constructor stores the filter values and loads
' the matching rows through the data layer straight away, throwing a CacheItemException if the
' load does not succeed. GenerateReport then creates the report over those rows and adds, in
' order, the header and footer, a filter summary, and the item grid. The three section builders
' all write into the shared _report field, so they only work after GenerateReport has assigned it.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Constants.AlignmentH
Imports RalnoRo.Reporting.Constants.ColumnType
Imports RalnoRo.Reporting.Constants.SpacerType
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports ZALRONOR.Common.DAL.Silos.ProductionListItem_ReturnToStock

Namespace Global.ZALRONOR.Common.Reports.ReturnToStockItem.PDF
Public Class Report
    Implements IReport

    Private _report As RalnoRoReport
    Private ReadOnly _subTitle As String
    Private ReadOnly _productTypeID_ProductTypeName As String
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _productionListID As Integer?
    ''' <summary>
    ''' Loaded once in the constructor and reused by every GenerateReport call; its Data feeds both
    ''' the report and the grid.
    ''' </summary>
    Private ReadOnly _productionListItem_ReturnToStockCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Used for the header title and for DocumentFileName, so changing it also renames the output
    ''' document.
    ''' </summary>
    Private Const REPORT_TITLE As String = "Return to Stock List Report"
    Public ReadOnly Property DocumentFileName As String = REPORT_TITLE Implements IReport.DocumentFileName

    Public Sub New(subTitle As String, ProductTypeID_ProductTypeName As String, ProductTypeID As Integer?, DBSearchText As String, ProductionListID As Integer?)
        _subTitle = subTitle
        _productTypeID_ProductTypeName = ProductTypeID_ProductTypeName
        _productTypeID = ProductTypeID
        _dBSearchText = DBSearchText
        _productionListID = ProductionListID
        ' Arguments go in search text, production list, product type order, which is not the
        ' constructor's parameter order; the two Integer? values would still compile if they were
        ' swapped.
        _productionListItem_ReturnToStockCacheItem = Helpers.RENNONOR.DataLayer.ProductionListItem_ReturnToStock.Get(_dBSearchText, _productionListID, _productTypeID)
        If Not _productionListItem_ReturnToStockCacheItem.Success Then Throw New Structures.CacheItemException(_productionListItem_ReturnToStockCacheItem, False)
    End Sub

    ''' <summary>
    ''' Each call replaces _report with a fresh instance, so sections added by an earlier call are
    ''' not carried over.
    ''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _productionListItem_ReturnToStockCacheItem.Data)
        HeaderFooterSection()
        FilterSection()
        ProductionListItem_ReturnToStockGrid()
        Return _report
    End Function

    Private Sub HeaderFooterSection()
        _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, 13.0, _subTitle, 10.0, Nothing, 9.0, 200, Nothing, 9.0, False))
        _report.AddFooterSection(Common.GenericFooter(Nothing))
    End Sub

    Private Sub FilterSection()
        ' The product type filter gets its ID plus the display name passed into the constructor,
        ' while the search filter is given no separate display text.
        _report.AddFilterListSection("Product Type", _productTypeID, _productTypeID_ProductTypeName, False)
        _report.AddFilterListSection("Search", _dBSearchText, Nothing, False)
    End Sub

    Private Sub ProductionListItem_ReturnToStockGrid()
        ' The grid reads the same Data object as the report and takes its page type from _report,
        ' which is why this method must run after GenerateReport sets that field.
        Dim gridSection As New GridSection(_report.PageType, _productionListItem_ReturnToStockCacheItem.Data, AbstractBorderType.RowOver, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

        gridSection.AddColumn(Fields.PRODUCTTYPENAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PRODUCTNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PRODUCTOPTIONNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Product Option", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

        ' The AVAILABLEQTY field appears under the heading Used Prod Qty. Both quantity columns
        ' use "{0:###,0.###}", so 2 shows as "2", 1234.5 as "1,234.5", and 0.1234 rounds to
        ' "0.123"; vbCrLf splits each header onto two lines.
        gridSection.AddColumn(Fields.AVAILABLEQTY, ColumnType.NonCurrencyNumber, ColumnSummaryType.None, AlignmentH.Right, "Used" & vbCrLf & "Prod Qty", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.ACTUALITEMQTY, ColumnType.NonCurrencyNumber, ColumnSummaryType.None, AlignmentH.Right, "Stock" & vbCrLf & "Return Qty", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.STOCKLOCATIONNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "To Stock Location", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

        _report.AddSection(gridSection, ItemBorder)
    End Sub

End Class
End Namespace
