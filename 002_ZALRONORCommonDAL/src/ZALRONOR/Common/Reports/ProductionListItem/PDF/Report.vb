' Produces the production pick list report: an A4 landscape layout with a titled header, a generic
' footer, a summary of the applied filters and a fully bordered grid of list items with stock and
' picked quantities. The constructor stores the filter values and queries production list items by
' search text, production list and product type, and it throws a CacheItemException if the query
' fails. GenerateReport creates the report over that data and then adds the header and footer, the
' filters and the grid in that order. Each helper writes into the shared _report field.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Exceptions
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.RENNONORTypes

Namespace Global.ZALRONOR.Common.Reports.ProductionListItem.PDF

Public Class Report

    Implements RalnoRo.Reporting.Interfaces.IReport

    Private _report As RalnoRoReport

    Private ReadOnly _subTitle As String
    ''' <summary>
    ''' Display text that is paired with _productTypeID in the Product Type filter entry.
    ''' </summary>
    Private ReadOnly _productTypeID_ProductTypeName As String
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _dBSearchText As String

    Private ReadOnly _productionListID As Integer?
    Private ReadOnly _productionListItemCacheItem As CacheItem

    ''' <summary>
    ''' This value serves as both the document file name and the header title, so changing it
    ''' changes both.
    ''' </summary>
    Private Const REPORT_TITLE = "Production Pick List Report"

    Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(subTitle As String, ProductTypeID_ProductTypeName As String, ProductTypeID As Integer?, DBSearchText As String, ProductionListID As Integer?)
        _subTitle = subTitle

        DocumentFileName = REPORT_TITLE
        _productTypeID_ProductTypeName = ProductTypeID_ProductTypeName
        _productTypeID = ProductTypeID
        _dBSearchText = DBSearchText

        _productionListID = ProductionListID

        ' This runs once, when the object is constructed, and the same cached data backs every
        ' later GenerateReport call.
        _productionListItemCacheItem = Helpers.RENNONOR.DataLayer.ProductionListItem.Get(_dBSearchText, Nothing, _productionListID, _productTypeID)
        If Not _productionListItemCacheItem.Success Then Throw New CacheItemException(_productionListItemCacheItem, False)
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

        ' This must run before the helpers below, because they all add to this report and the grid
        ' reads its page type.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _productionListItemCacheItem.Data)

        HeaderFooterSection()

        FilterSection()

        ProductionListItemGrid()

        Return _report
    End Function

    Private Sub HeaderFooterSection()
        _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, 13, _subTitle, 10))
        _report.AddFooterSection(Common.GenericFooter)
    End Sub

    Private Sub FilterSection()

        _report.AddFilterListSection("Product Type", _productTypeID, _productTypeID_ProductTypeName)
        ' The search entry passes Nothing as its display text, whereas the product type entry
        ' pairs its ID with its name.
        _report.AddFilterListSection("Search", _dBSearchText, Nothing)

    End Sub

    Private Sub ProductionListItemGrid()

        Dim gridSection = New GridSection(_report.PageType, _productionListItemCacheItem.Data, AbstractBorderType.All, False, 8, False)

        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.PRODUCTTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product Type")
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.PRODUCTNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product")
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.PRODUCTOPTIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product Option")
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.STOCKLOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "From Stock Location")
        ' "{0:###,0.###}" groups thousands and keeps up to three decimals, dropping trailing
        ' zeros, so 1234.5 shows as "1,234.5" and 0 shows as "0". All three quantity columns use
        ' this format.
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.CURRENTSTOCKQTY, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Centre, "Current" & vbCrLf & "Stock Qty", , , 90, , , "{0:###,0.###}")
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.AVAILABLEQTY, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Centre, "Available Qty", , , 90, , , "{0:###,0.###}")
        gridSection.AddColumn(DAL.Silos.ProductionListItem.Fields.ACTUALITEMQTY, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Centre, "Items Picked" & vbCrLf & "To Production", , , 90, , , "{0:###,0.###}")

        _report.AddSection(gridSection, SpacerType.Space)
    End Sub


End Class

End Namespace
