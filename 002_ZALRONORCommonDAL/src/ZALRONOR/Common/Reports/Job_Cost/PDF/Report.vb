' Builds a landscape A4 job-cost report from the cost rows fetched for one client, job and
' cost-type filter. The constructor stores the filters, fetches the rows once and throws if the
' fetch did not succeed, so an instance only exists with usable data. GenerateReport then creates
' a fresh report over that data and fills it in a fixed order: header and footer, the three filter
' entries, then the cost grid. The private section builders all write to the _report field, so
' they only work after GenerateReport has assigned it.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Global.ZALRONOR.Common.Reports.Job_Cost.PDF

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Variables"

        ''' <summary>
        ''' Set on each GenerateReport call and Nothing until then, so the section builders would
        ''' fail if called first.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _clientID_ClientName As String
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _jobID_JobFullName As String
        Private ReadOnly _jobID As Integer?
        Private ReadOnly _costTypeID_CostTypeName As String
        Private ReadOnly _costTypeID As Integer?
        ''' <summary>
        ''' Fetched once at construction. Its Data backs both the report and the grid, so repeated
        ''' GenerateReport calls reuse the same rows rather than fetching again.
        ''' </summary>
        Private ReadOnly _job_CostCacheItem As DAL.Framework.CacheItem
        Private Const REPORT_TITLE As String = "Job Costs Report"

#End Region

#Region "Construction"

        Public Sub New(ByVal ClientID_ClientName As String,
                       ByVal ClientID As Integer?,
                       ByVal JobID_JobFullName As String,
                       ByVal JobID As Integer?,
                       ByVal CostTypeID_CostTypeName As String,
                       ByVal CostTypeID As Integer?)

            _clientID_ClientName = ClientID_ClientName
            _clientID = ClientID
            _jobID_JobFullName = JobID_JobFullName
            _jobID = JobID
            _costTypeID_CostTypeName = CostTypeID_CostTypeName
            _costTypeID = CostTypeID

            ' The data layer takes its filters in client, cost type, job order, which differs from
            ' the constructor's parameter order. Swapping these nullable Integer arguments would
            ' still compile.
            _job_CostCacheItem = Helpers.RENNONOR.DataLayer.Job_Cost.Get(_clientID, _costTypeID, _jobID)
            ' Failing here means a caller never gets a report object whose data fetch failed. The
            ' exception carries the cache item itself.
            If Not _job_CostCacheItem.Success Then Throw New Structures.CacheItemException(_job_CostCacheItem, False)

        End Sub

#End Region

#Region "Public Properties"

        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' A new report is made on each call, so calling twice returns two independent
            ' documents rather than appending sections to the first.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _job_CostCacheItem.Data)

            HeaderFooterSection()
            FilterSection()
            Job_CostGrid()

            Return _report

        End Function

        ''' <summary>
        ''' Shares REPORT_TITLE with the header, so the file name and the printed title always
        ''' match.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = REPORT_TITLE Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Private Functions"

        Private Sub HeaderFooterSection()

            _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, 13, Nothing, 10, Nothing, 9, 200, Nothing, 9, False))
            _report.AddFooterSection(Common.GenericFooter(Nothing))

        End Sub

        Private Sub FilterSection()

            ' Each filter line pairs the nullable ID with its display name, and the order of these
            ' calls is the order the filters are listed.
            _report.AddFilterListSection("Client", _clientID, _clientID_ClientName, False)
            _report.AddFilterListSection("Job", _jobID, _jobID_JobFullName, False)
            _report.AddFilterListSection("Cost Type", _costTypeID, _costTypeID_CostTypeName, False)

        End Sub

        Private Sub Job_CostGrid()

            ' "Total" is passed with the grid settings, and only the Cost column below is marked
            ' for summing.
            Dim grid As New GridSection(_report.PageType, _job_CostCacheItem.Data, AbstractBorderType.PartialHorizontal, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

            grid.AddColumn(DAL.Silos.Job_Cost.Fields.COSTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Cost Type", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.PRODUCTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.PRODUCTOPTIONNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Option", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' vbCrLf splits the header across two lines. "{0:n0}" rounds to whole numbers with
            ' group separators, so 1234.6 shows as "1,235".
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.ITEMQTY, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Total" & vbCrLf & "Qty", "", Nothing, 60, Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.TEAMROLENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Labour Role", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' "{0:###,0.###}" keeps up to three decimals and drops trailing zeros, so 1234.5 shows
            ' as "1,234.5" and 2 shows as "2".
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.TIMESHEETHOURS, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Total" & vbCrLf & "Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' This is the only column with ColumnSummaryType.Sum, so it is the only one totalled.
            ' "{0:c2}" formats it as currency with two decimals in the current culture.
            grid.AddColumn(DAL.Silos.Job_Cost.Fields.TOTALCOST, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Cost", "", Nothing, 90, Nothing, Nothing, "{0:c2}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

            ' Added last so the grid follows the filter list.
            _report.AddSection(grid, SpacerType.Small)

        End Sub

#End Region

    End Class

End Namespace
