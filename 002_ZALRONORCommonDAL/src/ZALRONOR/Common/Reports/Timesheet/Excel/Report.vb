' Builds a landscape A4 grid of timesheet entries from a data set fetched once, when the object is
' constructed, using optional team member, client, job, item type and date-range filters. The
' constructor throws a CacheItemException when the lookup does not report success, so
' GenerateReport works only with successful data. GenerateReport creates the report and then calls
' TimesheetGrid, which reads the report's page type and adds its section to the report. The hours
' and cost columns carry sum summaries.
Imports ZALRONOR.Common.DAL
Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering

Namespace Global.ZALRONOR.Common.Reports.Timesheet.Excel
    Public Class Report
        Implements Reporting.Interfaces.IReport

#Region " Declarations "

        ''' <summary>
        ''' Assigned only in GenerateReport; TimesheetGrid dereferences it, so the order of those
        ''' two calls matters.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _teamMemberUID As Integer?
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _jobID As Integer?
        Private ReadOnly _itemTypeID As Integer?
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        ''' <summary>
        ''' Holds the one lookup result that both the report and its grid are bound to.
        ''' </summary>
        Private ReadOnly _timesheetCacheItem As DAL.Framework.CacheItem

#End Region
#Region " Properties "

        Public ReadOnly Property DocumentFileName As String = "Timesheets Report" Implements Reporting.Interfaces.IReport.DocumentFileName

#End Region
#Region " Constructors "

        Public Sub New(TeamMemberUID As Integer?, ClientID As Integer?, JobID As Integer?, ItemTypeID As Integer?, DateFrom As Date?, DateTo As Date?)
            _teamMemberUID = TeamMemberUID
            _clientID = ClientID
            _jobID = JobID
            _itemTypeID = ItemTypeID
            _dateFrom = DateFrom
            _dateTo = DateTo

            'Here we fail the report early if the cache item did not succeed
            _timesheetCacheItem = Helpers.RENNONOR.DataLayer.Timesheet.[Get](_dateFrom, _dateTo, _clientID, _itemTypeID, _jobID, _teamMemberUID)
            ' Failing here stops a report from ever being built over a failed lookup.
            If Not _timesheetCacheItem.Success Then
                Throw New ZALRONOR.Common.Structures.CacheItemException(_timesheetCacheItem)
            End If
        End Sub

#End Region
#Region " Public Methods "

        Public Function GenerateReport() As RalnoRoReport Implements Reporting.Interfaces.IReport.GenerateReport
            ' Each call builds a fresh report over the same fetched data, replacing any previous
            ' one.
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _timesheetCacheItem.Data)

            'Place grid on report
            TimesheetGrid()

            Return _report
        End Function

        Private Sub TimesheetGrid()
            Dim gridSection As New Reporting.Sections.GridSection(_report.PageType, _timesheetCacheItem.Data, Reporting.Constants.AbstractBorderType.Thick_Without_Row_Divider, False, 8)

            ' The pattern gives a two-digit day, an abbreviated month name and a four-digit year.
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.TIMESHEETDATE, Reporting.Constants.ColumnType.Date, , Reporting.Constants.AlignmentH.Center, "Date", , , 90, , , "{0:dd MMM yyyy}")
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.TEAMMEMBERUSERDISPLAYNAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Team Member", columnWidth:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.TEAMROLENAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Team Role", columnWidth:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.JOBFULLNAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Job", columnWidth:=200)
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.ITEMTYPENAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Item Type", columnWidth:=140)
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.NOTES, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Notes", columnWidth:=300)
            ' Sum adds the hours into a summary value; the pattern drops trailing zeros and keeps
            ' up to three decimals, so 1234.5 is shown as "1,234.5" and 2 as "2".
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.TIMESHEETHOURS, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.Sum, Reporting.Constants.AlignmentH.Right, "Hours", , , 90, , , "{0:###,0.###}")
            ' Cost is also summed and shown as currency in the current culture with two decimals.
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.LINECOST, Reporting.Constants.ColumnType.Number, Reporting.Constants.ColumnSummaryType.Sum, Reporting.Constants.AlignmentH.Right, "Cost", , , 90, , , "{0:c2}")
            gridSection.AddColumn(DAL.Silos.Timesheet.Fields.LASTUPDATEDTEXT, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Last Updated By", columnWidth:=140)

            ' Added only after every column is defined.
            _report.AddSection(gridSection, Reporting.Constants.SpacerType.Taller)
        End Sub

#End Region

    End Class
End Namespace
