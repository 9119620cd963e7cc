' Produces the stock history export. The constructor takes eleven filter values, passes them to
' the movement data layer, and throws a CacheItemException straight away if the lookup fails, so a
' report object only exists once its rows have loaded. GenerateReport wraps those rows in an A4
' landscape report and adds a single movement grid, with no header, footer or filter sections.
' MovementGrid relies on the _report field that GenerateReport assigns just before calling it.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Constants.AlignmentH
Imports RalnoRo.Reporting.Constants.ColumnType
Imports RalnoRo.Reporting.Constants.SpacerType
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports ZALRONOR.Common.DAL.Silos.Movement

Namespace Global.ZALRONOR.Common.Reports.StockHistory.Excel
Public Class Report
    Implements IReport

    Private _report As RalnoRoReport
    Private ReadOnly _stockLocationID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _movementTypeID As Integer?
    Private ReadOnly _dateFrom As DateTime?
    Private ReadOnly _dateTo As DateTime?
    Private ReadOnly _stockTakeNo As Integer?
    Private ReadOnly _productionListNo As Integer?
    Private ReadOnly _purchaseOrderNo As Integer?
    ''' <summary>
    ''' This is the only non-nullable filter, so a caller must always supply a value for it.
    ''' </summary>
    Private ReadOnly _isCurrent As Boolean
    ''' <summary>
    ''' Kept separate from _stockLocationID and passed to the data layer as its own argument.
    ''' </summary>
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _movementCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Fixed text that does not depend on the filters, so every export gets the same document name.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Stock History Report" Implements IReport.DocumentFileName

    Public Sub New(StockLocationID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, MovementTypeID As Integer?, DateFrom As DateTime?, DateTo As DateTime?, StockTakeNo As Integer?, ProductionListNo As Integer?, PurchaseOrderNo As Integer?, IsCurrent As Boolean, LocationID As Integer?)
        _stockLocationID = StockLocationID
        _productTypeID = ProductTypeID
        _productID = ProductID
        _movementTypeID = MovementTypeID
        _dateFrom = DateFrom
        _dateTo = DateTo
        _stockTakeNo = StockTakeNo
        _productionListNo = ProductionListNo
        _purchaseOrderNo = PurchaseOrderNo
        _isCurrent = IsCurrent
        _locationID = LocationID
        ' Arguments follow the data layer's order, not the constructor's: the dates and IsCurrent
        ' first, then the IDs and numbers, with Nothing in the eleventh slot. Most are Integer?,
        ' so a misplaced value still compiles and is passed as a different filter.
        _movementCacheItem = Helpers.RENNONOR.DataLayer.Movement.Get(_dateFrom, _dateTo, _isCurrent, _locationID, _movementTypeID, _productID, _productionListNo, _productTypeID, _purchaseOrderNo, _stockLocationID, Nothing, _stockTakeNo)
        If (Not _movementCacheItem.Success) Then Throw New Structures.CacheItemException(_movementCacheItem, False)
    End Sub

    ''' <summary>
    ''' Each call builds a new report over the rows the constructor already loaded, so repeated
    ''' calls do not query the data layer again.
    ''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _movementCacheItem.Data)
        MovementGrid()
        Return _report
    End Function

    Private Sub MovementGrid()
        ' The border style is given as the integer 16 converted to AbstractBorderType rather than
        ' as a named member; the other settings, including the "Total" label, match the
        ' return-to-stock grid.
        Dim gridSection As New GridSection(_report.PageType, _movementCacheItem.Data, CType(16, AbstractBorderType), False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        ' Every column here has an explicit width, from 50 for the quantity up to 200 for the
        ' option and notes text; headers that contain vbCrLf wrap onto two lines.
        gridSection.AddColumn(Fields.LOCATIONNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Location", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.STOCKLOCATIONNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Stock Location", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.MOVEMENTTYPENAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Movement" & vbCrLf & "Type", "", Nothing, 70, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PRODUCTTYPENAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, 70, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' PRODUCTNAME is headed just Name, and the next column, PRODUCTCODE, is headed Supplier
        ' Code.
        gridSection.AddColumn(Fields.PRODUCTNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Name", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PRODUCTCODE, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Supplier Code", "", Nothing, 120, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PRODUCTOPTIONNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Product Option", "", Nothing, 200, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.NOTES, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Notes", "", Nothing, 200, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.PURCHASEORDERLINENOTEXT, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Purchase Order", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' The date is shown through a text column with a format string; HH is the 24-hour clock,
        ' so a movement at 2:05 pm shows its time as 14:05.
        gridSection.AddColumn(Fields.MOVEMENTDATETIME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Center, "Stock Movement" & vbCrLf & "Date/Time", "", Nothing, 140, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        gridSection.AddColumn(Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.NonCurrencyText, ColumnSummaryType.None, AlignmentH.Left, "Recorded By", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' This is the only column with a summary type other than None, alongside the grid's "Total"
        ' label. With "{0:###,0.###}", a change of -12 shows as "-12" and 1500.25 as "1,500.25".
        gridSection.AddColumn(Fields.ITEMQTY, ColumnType.NonCurrencyNumber, ColumnSummaryType.Sum, AlignmentH.Right, "Stock" & vbCrLf & "Change", "", Nothing, 50, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        _report.AddSection(gridSection, ItemBorder)
    End Sub

End Class
End Namespace
