' Builds a landscape A4 summary report listing per-job product, delivery, labour and total costs,
' filtered by client, job status and start and completion date ranges. The constructor stores the
' filters, fetches the matching rows once and throws if the fetch did not succeed. GenerateReport
' creates a fresh report over those rows and adds, in order, the header and footer, six filter
' entries and the cost grid. The section builders write to _report and so depend on GenerateReport
' having set it first.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Global.ZALRONOR.Common.Reports.Job_CostSummary.PDF

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Variables"

        ''' <summary>
        ''' Nothing until GenerateReport runs, and each call replaces it.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _clientID_ClientName As String
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _jobStatusID_JobStatusName As String
        Private ReadOnly _jobStatusID As Integer?
        ''' <summary>
        ''' Each of the four date bounds is optional. A Nothing value is still passed through to
        ''' both the data layer and the filter list.
        ''' </summary>
        Private ReadOnly _jobStartDateFrom As Date?
        Private ReadOnly _jobStartDateTo As Date?
        Private ReadOnly _jobCompletionDateFrom As Date?
        Private ReadOnly _jobCompletionDateTo As Date?
        ''' <summary>
        ''' Holds the rows for the object's lifetime, and every GenerateReport call reuses them
        ''' without a second fetch.
        ''' </summary>
        Private ReadOnly _job_CostSummaryCacheItem As DAL.Framework.CacheItem
        Private Const REPORT_TITLE As String = "Job Costs Summary Report"

#End Region

#Region "Construction"

        Public Sub New(ByVal ClientID_ClientName As String,
                       ByVal ClientID As Integer?,
                       ByVal JobStatusID_JobStatusName As String,
                       ByVal JobStatusID As Integer?,
                       ByVal JobStartDateFrom As Date?,
                       ByVal JobStartDateTo As Date?,
                       ByVal JobCompletionDateFrom As Date?,
                       ByVal JobCompletionDateTo As Date?)

            _clientID_ClientName = ClientID_ClientName
            _clientID = ClientID
            _jobStatusID_JobStatusName = JobStatusID_JobStatusName
            _jobStatusID = JobStatusID
            _jobStartDateFrom = JobStartDateFrom
            _jobStartDateTo = JobStartDateTo
            _jobCompletionDateFrom = JobCompletionDateFrom
            _jobCompletionDateTo = JobCompletionDateTo

            ' The data layer expects completion dates first, then start dates, then client and
            ' status. The four Date? arguments share a type, so swapping them would compile and
            ' silently filter on the wrong dates.
            _job_CostSummaryCacheItem = Helpers.RENNONOR.DataLayer.Job_CostSummary.Get(_jobCompletionDateFrom, _jobCompletionDateTo, _jobStartDateFrom, _jobStartDateTo, _clientID, _jobStatusID)
            ' Throwing here keeps a failed fetch from ever reaching GenerateReport.
            If Not _job_CostSummaryCacheItem.Success Then
                Throw New Structures.CacheItemException(_job_CostSummaryCacheItem, False)
            End If

        End Sub

#End Region

#Region "Public Properties"

        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' A new report on each call keeps sections from piling up when GenerateReport is
            ' called repeatedly.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _job_CostSummaryCacheItem.Data)

            HeaderFooterSection()
            FilterSection()
            Job_CostSummaryGrid()

            Return _report

        End Function

        Public ReadOnly Property DocumentFileName As String = REPORT_TITLE Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Private Functions"

        Private Sub HeaderFooterSection()

            _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, 13, Nothing, 10, Nothing, 9, 200, Nothing, 9, False))
            _report.AddFooterSection(Common.GenericFooter(Nothing))

        End Sub

        Private Sub FilterSection()

            _report.AddFilterListSection("Client", _clientID, _clientID_ClientName, False)
            _report.AddFilterListSection("Job Status", _jobStatusID, _jobStatusID_JobStatusName, False)
            ' The date filters pass only the value, with no separate display name as the ID
            ' filters have.
            _report.AddFilterListSection("Start From Date", _jobStartDateFrom, False)
            _report.AddFilterListSection("Start To Date", _jobStartDateTo, False)
            _report.AddFilterListSection("Completed From Date", _jobCompletionDateFrom, False)
            _report.AddFilterListSection("Completed To Date", _jobCompletionDateTo, False)

        End Sub

        Private Sub Job_CostSummaryGrid()

            Dim grid As New GridSection(_report.PageType, _job_CostSummaryCacheItem.Data, AbstractBorderType.PartialHorizontal, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

            ' "{0:f0}" prints the job number with no decimals and no group separators, so 1234
            ' shows as "1234" rather than "1,234".
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.JOBNO, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Job No", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.JOBSTATUSNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Job Status", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' Both date columns use a pattern of two-digit day, abbreviated month name and
            ' four-digit year, centred in a fixed width of 90.
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.STARTDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Center, "Start Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.COMPLETIONDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Center, "Completion Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' The four cost columns are the only ones marked ColumnSummaryType.Sum, so they are
            ' totalled while the job, client, status and date columns are not.
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.PRODUCTCOST, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Product Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.DELIVERYCOST, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Delivery Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.LABOURCOST, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Labour Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' Total cost is read from its own field rather than added up from the three cost
            ' columns before it.
            grid.AddColumn(DAL.Silos.Job_CostSummary.Fields.TOTALCOST, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Total Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

            ' Added last so the grid sits below the filter list.
            _report.AddSection(grid, SpacerType.Small)

        End Sub

#End Region

    End Class

End Namespace
