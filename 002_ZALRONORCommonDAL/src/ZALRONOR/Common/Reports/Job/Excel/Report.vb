' Builds a landscape A4 grid report of jobs from the Job_List query, with ten columns covering
' vehicle, client, dates, prices and status. The constructor stores seventeen filters, any of
' which may be Nothing, and passes them to the query in the query's own argument order. It throws
' if the query fails, so an instance exists only with successful data. GenerateReport creates a
' new RalnoRoReport over that data and calls Job_ListGrid. Job_ListGrid needs _report set because
' it reads its page type before adding the grid as the only section.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Reports.Job.Excel
    ''' <summary>
    ''' RalnoRo Report <<Jobs>>in Excel
    ''' </summary>
    Public Class Report
        Implements Interfaces.IReport

#Region "Fields And Properties"

        'Passed in as contructor parametere
        Private ReadOnly _clientID As Integer?
        ''' <summary>
        ''' Every filter is either nullable or a String, so a caller can leave any of them unset.
        ''' </summary>
        Private ReadOnly _clientContactID As Integer?
        Private ReadOnly _jobNo As Integer?
        Private ReadOnly _jobByUID As Integer?
        Private ReadOnly _jobStatusID As Integer?
        Private ReadOnly _quoteID As Integer?
        Private ReadOnly _chassisNo As String
        Private ReadOnly _pORef As String
        Private ReadOnly _productionYear As Integer?
        Private ReadOnly _cabTypeID As Integer?
        Private ReadOnly _buildTypeID As Integer?
        Private ReadOnly _endClientID As Integer?
        ''' <summary>
        ''' Date filters come in From/To pairs for start and completion dates. They are passed to
        ''' the query as given, with no check here that From precedes To.
        ''' </summary>
        Private ReadOnly _startDateFrom As DateTime?
        Private ReadOnly _startDateTo As DateTime?
        Private ReadOnly _completionDateFrom As DateTime?
        Private ReadOnly _completionDateTo As DateTime?
        Private ReadOnly _quoteNo As Integer?

        Private _report As RalnoRoReport
        ''' <summary>
        ''' Fixed file name returned through IReport, whatever filters were used.
        ''' </summary>
        ReadOnly Property DocumentFileName As String = "Jobs Report" Implements Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' Query result fetched once in the constructor and reused by every GenerateReport call.
        ''' </summary>
        Private ReadOnly _job_ListCacheItem As CacheItem

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Parameters map one-to-one onto the fields. Adding a filter means a new parameter, a new
        ''' field and a new slot in the Get call, whose argument order differs from this one.
        ''' </summary>
        Public Sub New(
            ClientID As Integer?,
            ClientContactID As Integer?,
            JobNo As Integer?,
            JobByUID As Integer?,
            JobStatusID As Integer?,
            QuoteID As Integer?,
            ChassisNo As String,
            PORef As String,
            ProductionYear As Integer?,
            CabTypeID As Integer?,
            BuildTypeID As Integer?,
            EndClientID As Integer?,
            StartDateFrom As DateTime?,
            StartDateTo As DateTime?,
            CompletionDateFrom As DateTime?,
            CompletionDateTo As DateTime?,
            QuoteNo As Integer?
            )

            _clientID = ClientID
            _clientContactID = ClientContactID
            _jobNo = JobNo
            _jobByUID = JobByUID
            _jobStatusID = JobStatusID
            _quoteID = QuoteID
            _chassisNo = ChassisNo
            _pORef = PORef
            _productionYear = ProductionYear
            _cabTypeID = CabTypeID
            _buildTypeID = BuildTypeID
            _endClientID = EndClientID
            _startDateFrom = StartDateFrom
            _startDateTo = StartDateTo
            _completionDateFrom = CompletionDateFrom
            _completionDateTo = CompletionDateTo
            _quoteNo = QuoteNo
            ' Get takes the completion and start date pairs first. Then come build type, cab type,
            ' chassis, contact, client and end client, followed by a literal False. After that
            ' come job-by, job number, status, PO reference, production year, quote ID and quote
            ' number. Swapping two Integer? arguments would still compile, so check positions
            ' against Get when editing.
            _job_ListCacheItem = RENNONOR.DataLayer.Job_List.Get(_completionDateFrom, _completionDateTo, _startDateFrom, _startDateTo,
                                                            _buildTypeID, _cabTypeID, _chassisNo, _clientContactID, _clientID, _endClientID,
                                                            False, _jobByUID, _jobNo, _jobStatusID, _pORef, _productionYear, _quoteID, _quoteNo)


            ' Throwing here means GenerateReport never reads the Data of a failed query.
            If Not _job_ListCacheItem.Success Then
                Throw New CacheItemException(_job_ListCacheItem, False)
            End If
        End Sub
#End Region

#Region "PDF Functions"

        ''' <summary>Returns an initialised and formatted RalnoRoReport object</summary>
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport

            ' A fresh report on each call, so repeated calls give independent objects over the
            ' same cached data.
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _job_ListCacheItem.Data)

            Job_ListGrid()

            Return _report

        End Function

        Private Sub Job_ListGrid()

            ' Uses _report.PageType, so Job_ListGrid must run only after GenerateReport has
            ' assigned _report.
            Dim grid As New Sections.GridSection(_report.PageType, _job_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None,
                                                          countHeader:=False,
                                                          headerFontSize:=8,
                                                          hideColumnHeaders:=False,
                                                          rowStripeShading:=Nothing,
                                                          showGridLines:=False,
                                                          showGridHeaders:=False,
                                                          totalTextHeader:="Total",
                                                          totalRowHeight:=Nothing,
                                                          totalRowShadingColour:=Nothing)
            grid.AddColumn(DAL.Silos.Job_List.Fields.MANUFACTURERNAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Manufacturer", defaultWidth:=100)

            grid.AddColumn(DAL.Silos.Job_List.Fields.VEHICLEMODELNAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Vehicle Model", defaultWidth:=120)

            ' The f0 format prints a whole number without group separators, so job 10234 shows as
            ' 10234, not 10,234 as n0 would give.
            grid.AddColumn(DAL.Silos.Job_List.Fields.JOBNO,
                                                            RalnoRo.Reporting.Constants.ColumnType.Numeric, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Right,
                                                            headerText:="Job No", defaultWidth:=60,
                                                            format:="{0:f0}")

            grid.AddColumn(DAL.Silos.Job_List.Fields.CLIENTNAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Client", defaultWidth:=120)

            grid.AddColumn(DAL.Silos.Job_List.Fields.CHASSISNO,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Chassis No", defaultWidth:=120)

            ' The pattern gives a two-digit day, an abbreviated month name, a four-digit year and
            ' a 24-hour time. At 140 it is the widest column here, to fit that longer text.
            grid.AddColumn(DAL.Silos.Job_List.Fields.ADDEDDATETIME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Centre,
                                                            headerText:="Date of" & vbNewLine & "Order", defaultWidth:=140,
                                                            format:="{0:dd MMM yyyy HH:mm}")

            ' Same date pattern without the time, hence the narrower 90 width.
            grid.AddColumn(DAL.Silos.Job_List.Fields.STARTDATE,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Centre,
                                                            headerText:="Start Date", defaultWidth:=90,
                                                            format:="{0:dd MMM yyyy}")

            ' Both price columns use Sum, so each gets its own total. The c2 format prints the
            ' current culture's currency with two decimals; for example, 1500 becomes £1,500.00
            ' under en-GB.
            grid.AddColumn(DAL.Silos.Job_List.Fields.QUOTEPRICE,
                                                            RalnoRo.Reporting.Constants.ColumnType.Numeric, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right,
                                                            headerText:="Quote" & vbNewLine & "Price", defaultWidth:=90,
                                                            format:="{0:c2}")

            ' Summed separately from the quote price, so quoted and current totals can be compared
            ' side by side.
            grid.AddColumn(DAL.Silos.Job_List.Fields.JOBPRICE,
                                                            RalnoRo.Reporting.Constants.ColumnType.Numeric, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right,
                                                            headerText:="Current" & vbNewLine & "Price", defaultWidth:=90,
                                                            format:="{0:c2}")

            ' Status is added last, after the two summed price columns, so it appears at the
            ' right-hand end of the grid.
            grid.AddColumn(DAL.Silos.Job_List.Fields.JOBSTATUSNAME,
                                                           RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                           headerText:="Job Status", defaultWidth:=100)

            ' Adds the grid as the report's only section, with a fixed-amount spacer.
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.FixedAmount)

        End Sub

#End Region

    End Class
End Namespace
