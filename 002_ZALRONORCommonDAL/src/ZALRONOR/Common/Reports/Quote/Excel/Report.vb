' Builds a one-grid landscape report listing quotes that match the filters given to the
' constructor. The constructor makes the only data fetch, passing the twelve filters to the quote
' list call, and throws if the cache item is not successful. GenerateReport wraps that Data in a
' new A4 landscape RalnoRoReport and calls Quote_ListGrid. Quote_ListGrid reads _report.PageType
' and the same Data, builds eight columns and appends the grid to _report, so the report must be
' created before the grid.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces

Namespace Global.ZALRONOR.Common.Reports.Quote.Excel

  Public Class Report
    Implements IReport

#Region "Public Members"

    Public ReadOnly Property DocumentFileName As String = "Quotes Report" Implements IReport.DocumentFileName

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns a new report to it, which happens on every call.
    ''' </summary>
    Private _report As RalnoRoReport
    ''' <summary>
    ''' Each filter is read only in the constructor and is forwarded to Quote_List.Get unchanged,
    ''' including when it is Nothing.
    ''' </summary>
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _quoteNo As Integer?
    Private ReadOnly _quoteByUID As Integer?
    Private ReadOnly _quoteStatusID As Integer?
    Private ReadOnly _manufacturerID As Integer?
    Private ReadOnly _vehicleModelID As Integer?
    Private ReadOnly _productionYear As Integer?
    Private ReadOnly _cabTypeID As Integer?
    Private ReadOnly _buildTypeID As Integer?
    Private ReadOnly _endClientID As Integer?
    Private ReadOnly _quoteDateFrom As Date?
    Private ReadOnly _quoteDateTo As Date?

    Private ReadOnly _quote_ListCacheItem As CacheItem

#End Region

#Region "Constructors"

    Public Sub New(ByVal ClientID As System.Nullable(Of Integer), ByVal QuoteNo As System.Nullable(Of Integer), ByVal QuoteByUID As System.Nullable(Of Integer), ByVal QuoteStatusID As System.Nullable(Of Integer), ByVal ManufacturerID As System.Nullable(Of Integer), ByVal VehicleModelID As System.Nullable(Of Integer), ByVal ProductionYear As System.Nullable(Of Integer), ByVal CabTypeID As System.Nullable(Of Integer), ByVal BuildTypeID As System.Nullable(Of Integer), ByVal EndClientID As System.Nullable(Of Integer), ByVal QuoteDateFrom As System.Nullable(Of Date), ByVal QuoteDateTo As System.Nullable(Of Date))
      _clientID = ClientID
      _quoteNo = QuoteNo
      _quoteByUID = QuoteByUID
      _quoteStatusID = QuoteStatusID
      _manufacturerID = ManufacturerID
      _vehicleModelID = VehicleModelID
      _productionYear = ProductionYear
      _cabTypeID = CabTypeID
      _buildTypeID = BuildTypeID
      _endClientID = EndClientID
      _quoteDateFrom = QuoteDateFrom
      _quoteDateTo = QuoteDateTo

      ' The argument order differs from the constructor's parameter order. Ten of the filters are
      ' Integer? and two are Date?, so a swap between filters of the same type would compile
      ' without error, and any edit must be checked against the Get signature.
      _quote_ListCacheItem = RENNONOR.DataLayer.Quote_List.Get(_quoteDateFrom, _quoteDateTo, _buildTypeID, _cabTypeID, _clientID, _endClientID, _manufacturerID, _productionYear, _quoteByUID, _quoteNo, _quoteStatusID, _vehicleModelID)
      ' Throwing here ensures that a constructed Report always holds a successful cache item,
      ' which GenerateReport uses without checking again.
      If Not _quote_ListCacheItem.Success Then
        Throw New CacheItemException(_quote_ListCacheItem, False)
      End If

    End Sub

#End Region

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      ' This must be assigned before Quote_ListGrid runs, because that method reads
      ' _report.PageType.
      _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _quote_ListCacheItem.Data)

      Quote_ListGrid()

      Return _report

    End Function

    Private Sub Quote_ListGrid()

      ' Binds the grid to the same Data that the report was created with.
      Dim Quote_List_Grid As New GridSection(_report.PageType, _quote_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.FlatBorder, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
      ' The "{0:f0}" format shows 1234 as "1234" without group separators. The Version No column
      ' below uses "{0:n0}", which would show the same value as "1,234".
      Quote_List_Grid.AddColumn(Quote_List.Fields.QUOTENO, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Quote" & vbCrLf & "No", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      Quote_List_Grid.AddColumn(Quote_List.Fields.VERSIONNO, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Version" & vbCrLf & "No", "", Nothing, 60, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' This column, along with Client Contact, Quote By and Quote Status, passes Nothing as its
      ' width, while the other four columns give a fixed number.
      Quote_List_Grid.AddColumn(Quote_List.Fields.CLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Client", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      Quote_List_Grid.AddColumn(Quote_List.Fields.CLIENTCONTACTNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Client Contact", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' Every column in this grid uses ColumnSummaryType.None, so none of them, including this
      ' currency total, requests a sum.
      Quote_List_Grid.AddColumn(Quote_List.Fields.TOTALEXCVAT, RalnoRo.Reporting.Constants.ColumnType.DecimalColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Total" & vbCrLf & "Exc VAT", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      Quote_List_Grid.AddColumn(Quote_List.Fields.QUOTEBYUSERDISPLAYNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Quote By", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      ' The column is declared as a StringColumn but has a date pattern of two-digit day,
      ' abbreviated month name and four-digit year, with no time part. The month name follows the
      ' current culture.
      Quote_List_Grid.AddColumn(Quote_List.Fields.QUOTEDATE, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Quote Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
      Quote_List_Grid.AddColumn(Quote_List.Fields.QUOTESTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.StringColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Quote Status", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

      ' This is the report's only section, appended with a large spacer.
      _report.AddSection(Quote_List_Grid, RalnoRo.Reporting.Constants.SpacerType.LargeSpacer)

    End Sub

  End Class

End Namespace
