' Builds a printable job card for one job as an A4 portrait report. The constructor loads three
' data sets for the given job ID: the job row, its report items and its options. It throws a
' CacheItemException as soon as any load fails, so an instance only exists with all data in hand.
' GenerateReport then creates a fresh report from the job data and appends, in order, the header
' and footer, a two-column job details list, the items grid, the options grid and, when present,
' the job notes. Every section helper writes into the shared _report field, so they only work
' after GenerateReport has created it.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Reports.JobCard

Namespace Global.ZALRONOR.Common.Reports.JobCard.Custom

    ''' <summary>
    ''' Callers construct it with a job ID, then call GenerateReport; each call rebuilds the report
    ''' from the data loaded once in the constructor.
    ''' </summary>
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport


#Region "Private Variables"

        ''' <summary>
        ''' _report.
        ''' </summary>
        Private _report As RalnoRoReport

        ''' <summary>
        ''' _reportTitle.
        ''' </summary>
        Private ReadOnly _reportTitle As String


        ' Data

        ''' <summary>
        ''' _jobCacheItem.
        ''' </summary>
        Private ReadOnly _jobCacheItem As CacheItem

        ''' <summary>
        ''' Job items for the report, shown as rows of the items grid; it may hold any number of
        ''' rows.
        ''' </summary>
        Private ReadOnly _jobItem_ReportCacheItem As CacheItem

        ''' <summary>
        ''' Job options, shown as rows of the options grid.
        ''' </summary>
        Private ReadOnly _jobOptionCacheItem As CacheItem

#End Region


#Region "Properties"
        ''' <summary>
        ''' Set only in the constructor, through the auto-property's backing field, to the fixed
        ''' name JobCard.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Report" /> class.
        ''' </summary>
        ''' <exception cref="ZALRONOR.Common.Structures.CacheItemException"></exception>
        Public Sub New(ByVal JobID As Integer?)

            ' Setup the _jobCacheItem
            _jobCacheItem = RENNONOR.DataLayer.Job.Get(JobID)
            ' A failed load and a result that isn't exactly one row raise the same exception type,
            ' told apart by the second argument, False or True.
            If (Not _jobCacheItem.Success) Then Throw New CacheItemException(_jobCacheItem, False)
            ' Exactly one row is needed because the notes section reads Rows(0) directly.
            If (Not _jobCacheItem.IsSingleRow) Then Throw New CacheItemException(_jobCacheItem, True)

            ' Unlike the job, items and options are only checked for success, so zero or many rows
            ' are accepted.
            _jobItem_ReportCacheItem = RENNONOR.DataLayer.JobItem_Report.Get(JobID)
            If (Not _jobItem_ReportCacheItem.Success) Then Throw New CacheItemException(_jobItem_ReportCacheItem, False)

            _jobOptionCacheItem = RENNONOR.DataLayer.JobOption.Get(JobID)
            If (Not _jobOptionCacheItem.Success) Then Throw New CacheItemException(_jobOptionCacheItem, False)

            ' Fixed title passed to the standard header in HeaderFooterSection.
            _reportTitle = "Job Card"
            _DocumentFileName = "JobCard"

        End Sub


        ''' <summary>
        ''' Generates this instance.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' Create the new report
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _jobCacheItem.Data)

            ' Setup the Header / Footer
            HeaderFooterSection()

            ' Job Info
            JobSection()

            ' Add the Items grid
            JobItemGrid()

            ' Add the Options grid
            JobOptionGrid()

            ' Called last so the notes appear after both grids; it adds nothing when the job has
            ' no notes.
            Job_NotesSection()

            ' Returning the report.
            Return _report

        End Function


#Region "Structure"

        ''' <summary>
        ''' HeaderFooterSection.
        ''' </summary>
        Private Sub HeaderFooterSection()
            ' Header and footer come from shared helpers; the title is the only report-specific
            ' input.
            _report.AddHeaderSection(CustomCommon.StandardHeader(_reportTitle))
            _report.AddFooterSection(CustomCommon.StandardFooter(False, True, False, False))
        End Sub

#End Region


#Region "Header Section"

        ''' <summary>
        ''' Lays out two side-by-side columns of label and field pairs, all bound to the single job
        ''' row.
        ''' </summary>
        Private Sub JobSection()

            ' Create the Section
            Dim JobDetails As New ListSection(_report.PageType, _jobCacheItem.Data)
            ' Setup the Columns
            Dim JobDetailsCol1 As ListSectionColumn = JobDetails.NewColumn(130, 170)
            ' The first column also passes a second number (170), which the second column leaves
            ' out.
            Dim JobDetailsCol2 As ListSectionColumn = JobDetails.NewColumn(130)

            ' Column 1
            JobDetailsCol1.AddItem("Job No:", Silos.Job.Fields.JOBNO, , , , , , , , True)
            JobDetailsCol1.AddItem("Client:", Silos.Job.Fields.CLIENTNAME)
            JobDetailsCol1.AddItem("Make:", Silos.Job.Fields.MANUFACTURERNAME)
            JobDetailsCol1.AddItem("Cab Colour:", Silos.Job.Fields.CHASSISCOLOUR)
            JobDetailsCol1.AddItem("Build Type:", Silos.Job.Fields.BUILDTYPENAME)
            ' The pattern groups thousands and keeps at most two decimals, so a numeric 12500.5
            ' reads 12,500.5 and 12500 reads 12,500.
            JobDetailsCol1.AddItem("Length (mm):", Silos.Job.Fields.VEHICLELENGTHTEXT, , , "{0:###,0.##}")
            JobDetailsCol1.AddItem("Width (mm):", Silos.Job.Fields.VEHICLEWIDTHTEXT, , , "{0:###,0.##}")
            JobDetailsCol1.AddItem("Height (mm):", Silos.Job.Fields.VEHICLEHEIGHTTEXT, , , "{0:###,0.##}")

            ' Column 2
            JobDetailsCol2.AddItem("Start Date:", Silos.Job.Fields.STARTDATE, , , "{0:dd MMM yyyy}", , , , , True)
            JobDetailsCol2.AddItem("PO No:", Silos.Job.Fields.POREF)
            JobDetailsCol2.AddItem("Model:", Silos.Job.Fields.VEHICLEMODELNAME)
            JobDetailsCol2.AddItem("Chassis Number:", Silos.Job.Fields.CHASSISNO)
            JobDetailsCol2.AddItem("End User:", Silos.Job.Fields.ENDCLIENTNAME)

            ' Add it to the report
            _report.AddSection(JobDetails, SpacerType.TripleSpace)

        End Sub

#End Region


#Region "Body Section"

        Private Sub JobItemGrid()

            ' Create the section
            Dim ResourceGrid As GridSection = New GridSection(_report.PageType, _jobItem_ReportCacheItem.Data, , , , , , , , "Total", , , CustomCommon.ZALRONORBlue)

            ' Type and Description come from the item rows; no other item fields are shown.
            ResourceGrid.AddColumn(JobItem_Report.Fields.ITEMTYPENAME, , , , "Type",, , 120, , , , True)
            ResourceGrid.AddColumn(JobItem_Report.Fields.NOTES, , , , "Description",,, )
            ' An empty column headed Sign-Off, with no data field behind it.
            ResourceGrid.AddBlankColumn(120, "Sign-Off")

            ' Triple spacing after each section separates the details, items and options blocks.
            _report.AddSection(ResourceGrid, SpacerType.TripleSpace)

        End Sub

#End Region


#Region "Job Options Section"

        ''' <summary>
        ''' Table for Job options.
        ''' </summary>
        Private Sub JobOptionGrid()

            ' Create the Grid Section
            Dim OptionGrid = New GridSection(_report.PageType, _jobOptionCacheItem.Data, , , , , , , , "Total", , , CustomCommon.ZALRONORBlue)

            ' Add the Description
            OptionGrid.AddColumn(QuoteOption.Fields.NOTES, , , , "Options",, , )

            ' The options grid shows one column, the notes text of each option row.
            _report.AddSection(OptionGrid, SpacerType.TripleSpace)

        End Sub

#End Region


#Region "Notes Section"

        ''' <summary>
        ''' Adds the Notes Section.
        ''' </summary>
        Private Sub Job_NotesSection()

            ' Exit If Notes is Empty
            If (String.IsNullOrEmpty(_jobCacheItem.Data.Rows(0).Field(Of String)(Silos.Job.Fields.NOTES))) Then Exit Sub

            ' Create Notes Label
            _report.AddTextSection("Notes", , , AbstractBorderType.Bottom,,, , , ,,, , 0, , SpacerType.Single)
            ' The notes text gets its own bordered section under the heading; the check above
            ' ensures it is neither null nor empty.
            _report.AddTextSection(_jobCacheItem.Data.Rows(0).Field(Of String)(Silos.Job.Fields.NOTES), , , AbstractBorderType.Bottom,,, , , ,,, , 0, , SpacerType.Single)

            ' Exit the Section
            Exit Sub
        End Sub

#End Region

    End Class

End Namespace
