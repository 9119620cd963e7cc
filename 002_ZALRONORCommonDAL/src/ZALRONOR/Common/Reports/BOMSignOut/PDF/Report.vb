' Builds a portrait PDF sign-out sheet from the same job-product total data call and filters as
' the costing report. The constructor stores the filters and fetches the data immediately. It
' throws a CacheItemException when the fetch is not successful. GenerateReport creates the report
' object and then adds the header and footer, the filter list, and one grid. The grid holds the
' product names, the available quantity and two text columns, Qty Taken and Taken By. The private
' builders depend on the report field that GenerateReport sets, so they must run after it.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Namespace Global.ZALRONOR.Common.Reports.BOMSignOut.PDF
Public Class Report : Implements IReport
    ''' <summary>
    ''' Set by each GenerateReport call and dereferenced by every private section builder, so those
    ''' builders must not run before it is assigned.
    ''' </summary>
    Private _report As RalnoRoReport

    '------------------------------------------------------------
    'constants
    '------------------------------------------------------------
    Const REPORT_TITLE As String = "Bill of Materials Sign Out Report"

    '------------------------------------------------------------
    'report variables
    '------------------------------------------------------------
    Private ReadOnly _clientID_ClientName As String
    ''' <summary>
    ''' IDs filter the data call; the paired name strings are used only as display text in the
    ''' filter list.
    ''' </summary>
    Private ReadOnly _clientID As System.Nullable(Of Integer)

    Private ReadOnly _jobID_JobFullName As String
    Private ReadOnly _jobID As System.Nullable(Of Integer)

    Private ReadOnly _productTypeID_ProductTypeName As String
    Private ReadOnly _productTypeID As System.Nullable(Of Integer)

    ''' <summary>
    ''' Goes both to the data call and to the Search filter line.
    ''' </summary>
    Private ReadOnly _dBSearchText As String

    Private ReadOnly _isNotConsumable As Boolean
    ''' <summary>
    ''' Used only in the data call; it has no filter line, so it is not printed.
    ''' </summary>
    Private ReadOnly _isCurrent As Boolean

    '------------------------------------------------------------
    'cache items
    '------------------------------------------------------------
    Private ReadOnly _jobProduct_TotalCacheItem As DAL.Framework.CacheItem

    '------------------------------------------------------------
    'report properties.  send filters to caller for use in naming the reports
    '------------------------------------------------------------
    Public ReadOnly Property DocumentFileName As String = REPORT_TITLE Implements IReport.DocumentFileName

    '''' <summary>
    '''' Instantiate the report and make the necessary data calls
    '''' </summary>
    Public Sub New(ByVal ClientID_ClientName As String,
                   ByVal ClientID As System.Nullable(Of Integer),
                   ByVal JobID_JobFullName As String,
                   ByVal JobID As System.Nullable(Of Integer),
                   ByVal ProductTypeID_ProductTypeName As String,
                   ByVal ProductTypeID As System.Nullable(Of Integer),
                   ByVal DBSearchText As String,
                   ByVal IsNotConsumable As Boolean,
                   ByVal IsCurrent As Boolean)

        _clientID_ClientName = ClientID_ClientName
        _clientID = ClientID
        _jobID_JobFullName = JobID_JobFullName
        _jobID = JobID
        _productTypeID_ProductTypeName = ProductTypeID_ProductTypeName
        _productTypeID = ProductTypeID

        _dBSearchText = DBSearchText
        _isNotConsumable = IsNotConsumable
        _isCurrent = IsCurrent

        'make the necessary data calls for the report
        _jobProduct_TotalCacheItem = Helpers.RENNONOR.DataLayer.JobProduct_Total.Get(_dBSearchText, _clientID, _isCurrent, False, _isNotConsumable, False, False, _jobID, _productTypeID)
        ' Throwing here stops construction, so GenerateReport always works on data whose fetch
        ' succeeded.
        If Not _jobProduct_TotalCacheItem.Success Then Throw New Structures.CacheItemException(_jobProduct_TotalCacheItem, False)

    End Sub

    '''' <summary>
    '''' Generate the report
    '''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        'create the report object
        _report = New RalnoRoReport(PageTypes.A4_Portrait, _jobProduct_TotalCacheItem.Data)

        'headers & footers
        HeaderFooterSection()

        'report filters
        FilterSection()

        ' Called last so the grid follows the header, footer and filter sections in the report.
        JobProduct_TotalGrid()

        Return _report

    End Function

    '''' <summary>
    '''' header footer
    '''' </summary>
    Private Sub HeaderFooterSection()

        'header 
        _report.AddHeaderSection(ZALRONOR.Common.Reports.GenericHeader(REPORT_TITLE, 13, Nothing, 10, Nothing, 9, 200, Nothing, 9, False))

        'footer
        _report.AddFooterSection(ZALRONOR.Common.Reports.GenericFooter(Nothing))

    End Sub

    '''' <summary>
    '''' add all filters
    '''' </summary>
    Private Sub FilterSection()

        ' The label, ID and display name are passed together, and the caller must keep the ID and
        ' name consistent.
        _report.AddFilterListSection("Client", _clientID, _clientID_ClientName, False)
        _report.AddFilterListSection("Job", _jobID, _jobID_JobFullName, False)
        _report.AddFilterListSection("Product Type", _productTypeID, _productTypeID_ProductTypeName, False)
        _report.AddFilterListSection("Search", _dBSearchText, Nothing, False)
        ' Uses the Boolean overload, which has no display-name argument.
        _report.AddFilterListSection("Exclude Consumables?", _isNotConsumable, False)

    End Sub

    ''' <summary>
    ''' Builds one grid of six columns with widths 100, 180, 100, 60, 60 and 170, which total 670,
    ''' from the data set given to the report object. Unlike the costing grid, no column asks for a
    ''' Sum summary.
    ''' </summary>
    Private Sub JobProduct_TotalGrid()


        'product grid
        Dim jobProduct_TotalGridSection As New GridSection(_report.PageType, _jobProduct_TotalCacheItem.Data, AbstractBorderType.RowOver, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, 180, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTOPTIONNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Option", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' The ###,0.### format groups thousands and shows up to three decimals, so 1234.5 prints
        ' as 1,234.5, 2 as 2 and 0.12345 as 0.123.
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.AVAILABLEQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Available Qty", "", Nothing, 60, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' This column and the next read the QTYTAKENBLANKTEXT and TAKENBYBLANKTEXT fields as
        ' left-aligned text, not numbers.
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.QTYTAKENBLANKTEXT, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Qty Taken", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.TAKENBYBLANKTEXT, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Taken By", "", Nothing, 170, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

        ' Adds the grid followed by a spacer.
        _report.AddSection(jobProduct_TotalGridSection, SpacerType.Spacer)

    End Sub

End Class

End Namespace
