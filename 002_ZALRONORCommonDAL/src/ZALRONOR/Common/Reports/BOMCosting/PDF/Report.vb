' Builds a landscape PDF report of bill-of-materials costs from one job-product total data set.
' The constructor stores the filter values and fetches the data at once. If the fetch does not
' report success it throws a CacheItemException, so a constructed object always holds successful
' data. GenerateReport then creates the report object and adds, in order, the header and footer, a
' list of the filters used, and one grid of product, quantity and cost columns. The private
' section builders all write to the report field that GenerateReport sets, so they only work after
' it has created that object.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Namespace Global.ZALRONOR.Common.Reports.BOMCosting.PDF
''' <summary>
''' Implements IReport through DocumentFileName and GenerateReport, so callers can handle it the
''' same way as the other IReport classes in this document.
''' </summary>
Public Class Report : Implements IReport
    ''' <summary>
    ''' Assigned anew on each GenerateReport call; HeaderFooterSection, FilterSection and
    ''' JobProduct_TotalGrid all dereference it, so it must be set before they run.
    ''' </summary>
    Private _report As RalnoRoReport

    '------------------------------------------------------------
    'constants
    '------------------------------------------------------------
    Const REPORT_TITLE As String = "Bill of Materials Costing Report"

    '------------------------------------------------------------
    'report variables
    '------------------------------------------------------------
    Private ReadOnly _clientID_ClientName As String
    ''' <summary>
    ''' Each ID goes to the data call, while its matching name string is used only as display text
    ''' in the filter list.
    ''' </summary>
    Private ReadOnly _clientID As System.Nullable(Of Integer)

    ''' <summary>
    ''' The caller supplies the ID and its name separately, so nothing here checks that the printed
    ''' name belongs to the ID that filtered the data.
    ''' </summary>
    Private ReadOnly _jobID_JobFullName As String
    Private ReadOnly _jobID As System.Nullable(Of Integer)

    Private ReadOnly _productTypeID_ProductTypeName As String
    Private ReadOnly _productTypeID As System.Nullable(Of Integer)

    ''' <summary>
    ''' Used twice: as the search argument of the data call and as the value of the Search filter
    ''' line.
    ''' </summary>
    Private ReadOnly _dBSearchText As String

    Private ReadOnly _isNotConsumable As Boolean
    ''' <summary>
    ''' Used only in the data call; FilterSection has no line for it, so it does not appear among
    ''' the printed filters.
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
        ' Failing here, in the constructor, means no Report object exists after a failed fetch, so
        ' GenerateReport can use the data without its own Success check.
        If Not _jobProduct_TotalCacheItem.Success Then Throw New Structures.CacheItemException(_jobProduct_TotalCacheItem, False)

    End Sub

    '''' <summary>
    '''' Generate the report
    '''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        'create the report object
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _jobProduct_TotalCacheItem.Data)

        'headers & footers
        HeaderFooterSection()

        'report filters
        FilterSection()

        ' Runs last, after the header, footer and filter sections, because sections are added to
        ' the report in the order these calls run.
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

        ' Each of these lines pairs a label with an ID and its display name taken from the
        ' constructor arguments.
        _report.AddFilterListSection("Client", _clientID, _clientID_ClientName, False)
        _report.AddFilterListSection("Job", _jobID, _jobID_JobFullName, False)
        _report.AddFilterListSection("Product Type", _productTypeID, _productTypeID_ProductTypeName, False)
        _report.AddFilterListSection("Search", _dBSearchText, Nothing, False)
        ' The consumable flag uses the shorter overload, which takes a Boolean value and no
        ' display name.
        _report.AddFilterListSection("Exclude Consumables?", _isNotConsumable, False)

    End Sub

    ''' <summary>
    ''' Builds the single grid from the same data set that was given to the report object. It has
    ''' eleven columns whose widths add up to 1000: 90, 100, 90 and eight more at 90.
    ''' </summary>
    Private Sub JobProduct_TotalGrid()


        'product grid
        Dim jobProduct_TotalGridSection As New GridSection(_report.PageType, _jobProduct_TotalCacheItem.Data, AbstractBorderType.RowOver, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, 100, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PRODUCTOPTIONNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Option", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' Quantity columns use the f0 format, which rounds to whole numbers, so 12.6 prints as 13
        ' and 12.4 as 12.
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.BOMQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "BOM" & vbCrLf & "Qty", "", Nothing, 90, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' Cost columns use c2, which is currency with two decimals under the current culture, so
        ' 1234.5 shows as 1,234.50 with that culture's symbol. Only the three cost columns ask for
        ' a Sum summary.
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.TOTALCOST, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "BOM" & vbCrLf & "Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.USEDQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Used" & vbCrLf & "Prod Qty", "", Nothing, 90, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.AVAILABLEQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Available" & vbCrLf & "Stock Qty", "", Nothing, 90, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.PURCHASEQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Pending" & vbCrLf & "Purchase Qty", "", Nothing, 90, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        ' Like the other cost columns, this column is summed, while the quantity columns between
        ' them use ColumnSummaryType.None.
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.ALLOCATEDCOST, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Allocated" & vbCrLf & "Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.REQUIREDQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Additional" & vbCrLf & "Req Qty", "", Nothing, 90, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        jobProduct_TotalGridSection.AddColumn(DAL.Silos.JobProduct_Total.Fields.REQUIREDCOST, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Additional" & vbCrLf & "Cost Est", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

        ' Adds the finished grid, followed by a spacer.
        _report.AddSection(jobProduct_TotalGridSection, SpacerType.Spacer)

    End Sub

End Class

End Namespace
