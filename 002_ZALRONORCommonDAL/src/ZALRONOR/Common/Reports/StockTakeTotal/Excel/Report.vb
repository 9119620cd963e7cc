' Builds an A4 landscape stocktake totals report as one grid of product and option names, quantity
' totals and cost values. The constructor fetches the totals rows once through the
' StocktakeItem_Totals data layer call, filtered by stocktake, product type, product and two
' flags. It throws a CacheItemException when the fetch reports failure. GenerateReport creates a
' new RalnoRoReport over that data. StocktakeItem_TotalsGrid then defines the columns and appends
' the grid, relying on _report having just been assigned.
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

Namespace Global.ZALRONOR.Common.Reports.StockTakeTotal.Excel

Public Class Report
    Implements IReport
#Region "Properties"
    ''' <summary>
    ''' Set only by GenerateReport; StocktakeItem_TotalsGrid reads its PageType and adds its section
    ''' to it, so it must run after that assignment.
    ''' </summary>
    Private _report As RalnoRoReport
    ''' <summary>
    ''' Unlike the items report, there is no stock location or count-by filter here; these values
    ''' are used only to build the request in the constructor.
    ''' </summary>
    Private ReadOnly _stocktakeID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _isNotEmptyLocation As Boolean
    Private ReadOnly _isNotAsPlanned As Boolean

    ''' <summary>
    ''' Holds the totals rows fetched once at construction; every GenerateReport call binds to this
    ''' same Data.
    ''' </summary>
    Private ReadOnly _stocktakeItem_TotalsCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Stocktake Totals Report" Implements IReport.DocumentFileName
#End Region

    Public Sub New(StocktakeID As Integer?, ProductTypeID As Integer?, ProductID As Integer?,
                   IsNotEmptyLocation As Boolean, IsNotAsPlanned As Boolean)
        Me._stocktakeID = StocktakeID
        Me._productTypeID = ProductTypeID
        Me._productID = ProductID
        Me._isNotEmptyLocation = IsNotEmptyLocation
        Me._isNotAsPlanned = IsNotAsPlanned

        ' The flags are passed first and the IDs follow from product to stocktake, which is not
        ' the constructor's order; the three IDs share the Integer? type, so a positional swap
        ' would still compile.
        _stocktakeItem_TotalsCacheItem = ZALRONOR.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.Get(_isNotAsPlanned, _isNotEmptyLocation, _productID, _productTypeID, _stocktakeID)
        ' Throwing here ensures no instance is left holding a failed result for GenerateReport to
        ' render.
        If _stocktakeItem_TotalsCacheItem.Success = False Then
            Throw New ZALRONOR.Common.Structures.CacheItemException(_stocktakeItem_TotalsCacheItem, False)
        End If

    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        ' Each call builds a new report object rather than reusing an earlier one.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, Me._stocktakeItem_TotalsCacheItem.Data)
        Call StocktakeItem_TotalsGrid()
        Return _report
    End Function

    Private Sub StocktakeItem_TotalsGrid()

        ' Bound to the same Data as the report, with grid-level summary row and column set to
        ' False and sorting off.
        Dim grid As GridSection = New GridSection(_report.PageType, Me._stocktakeItem_TotalsCacheItem.Data, AbstractBorderType.ThinDarkBlue, isPaged:=False, borderMarging:=8,
                                    isPrintDefaultNoConfigMessage:=False, vPos:=Nothing, SummaryRow:=False, SummaryColumn:=False,
                                    SummaryString:="Total", summaryPos:=Nothing, BackcolorAlt:=Nothing, BackColor:=Nothing,
                                    Flex:=False, FontName:=Nothing, DoNotPrintEmptyRecord:=False, IsSortable:=False)


        ' Names are shown here instead of IDs, each in a 120-wide left-aligned column with no data
        ' format.
        grid.AddColumn(StocktakeItem_Totals.Fields.PRODUCTNAME, columntype:=ColumnType.dbString, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Product", columnFormat:="", link:=Nothing, _
                            width:=120, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:=Nothing, IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem_Totals.Fields.PRODUCTOPTIONNAME, columntype:=ColumnType.dbString, summaryType:=ColumnSummaryType.None, _
                            alignmentH:=AlignmentH.Left, columnHeader:="Product Option", columnFormat:="", link:=Nothing, _
                            width:=120, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:=Nothing, IsReportParameters:=False, _
                            IsSortable:=False, IsMultiline:=False)
        ' The {0:###,0.###} format groups thousands and keeps up to three decimals without
        ' trailing zeros: 1500.250 becomes 1,500.25.
        grid.AddColumn(StocktakeItem_Totals.Fields.ACTUALITEMQTY, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None,
                       alignmentH:=AlignmentH.Right, columnHeader:="Total" & vbCrLf & "Actual Qty", columnFormat:="", link:=Nothing,
                       width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False,
                       IsSortable:=False, IsMultiline:=False)

        grid.AddColumn(StocktakeItem_Totals.Fields.EXPECTEDITEMQTY, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None,
                       alignmentH:=AlignmentH.Right, columnHeader:="Total" & vbCrLf & "Expected Qty", columnFormat:="", link:=Nothing,
                       width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False,
                       IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None,
                       alignmentH:=AlignmentH.Right, columnHeader:="Total" & vbCrLf & "Difference Qty", columnFormat:="", link:=Nothing,
                       width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:###,0.###}", IsReportParameters:=False,
                       IsSortable:=False, IsMultiline:=False)

        ' The {0:c2} format shows a currency value with two decimals in the current culture, e.g.
        ' 12.5 becomes $12.50 under en-US.
        grid.AddColumn(StocktakeItem_Totals.Fields.ITEMCOSTPRICE, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.None,
                      alignmentH:=AlignmentH.Right, columnHeader:="Item" & vbCrLf & "Value", columnFormat:="", link:=Nothing,
                      width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:c2}", IsReportParameters:=False,
                      IsSortable:=False, IsMultiline:=False)

        ' This column and the cost difference column are the only two marked with a Sum summary
        ' type, although the grid itself was created with SummaryRow False.
        grid.AddColumn(StocktakeItem_Totals.Fields.LINECOSTPRICE, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.Sum,
                       alignmentH:=AlignmentH.Right, columnHeader:="Total" & vbCrLf & "Value", columnFormat:="", link:=Nothing,
                       width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:c2}", IsReportParameters:=False,
                       IsSortable:=False, IsMultiline:=False)
        grid.AddColumn(StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE, columntype:=ColumnType.dbNumeric, summaryType:=ColumnSummaryType.Sum,
                       alignmentH:=AlignmentH.Right, columnHeader:="Total" & vbCrLf & "Difference", columnFormat:="", link:=Nothing,
                       width:=70, backColorAlt:=Nothing, backColor:=Nothing, dataFormat:="{0:c2}", IsReportParameters:=False,
                       IsSortable:=False, IsMultiline:=False)

        ' Appended after every column is defined, with a horizontal line spacer.
        Me._report.AddSection(grid, SpacerType.HorizontalLine)

    End Sub


End Class

End Namespace
