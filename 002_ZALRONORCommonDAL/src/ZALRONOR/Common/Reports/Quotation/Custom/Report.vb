' Builds a printable A4 quotation from three data loads for one quote: the quote header row, its
' line items and its optional extras. The constructor fetches and checks all three up front and
' fixes the document name, so a bad quote fails before any layout starts. GenerateReport then
' creates the report object and calls each private section builder in turn. Every builder appends
' to the shared _report field, so they work only after GenerateReport has set it, and their call
' order is the order the sections appear on the page.
Imports ZALRONOR.Common.DAL
Imports System.Drawing
Imports ZALRONOR.Common.DAL.DBCache
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Extensions
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections

Namespace Global.ZALRONOR.Common.Reports.Quotation.Custom
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Rebuilt on every GenerateReport call, so a second call starts a fresh document rather
        ''' than appending to the first.
        ''' </summary>
        Dim _report As RalnoRoReport
        Dim _reportTitle As String
        ''' <summary>
        ''' Holds the single quote header row; every Rows(0) read in this class depends on the
        ''' row-count check in the constructor.
        ''' </summary>
        Private ReadOnly _quote_ReportCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _quoteItem_ReportCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _quoteOptionCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
        ''' <summary>
        ''' All three loads must report success, or a CacheItemException stops construction; the
        ''' header load must also return exactly one row.
        ''' </summary>
        Public Sub New(ByVal QuoteID As Integer?)

            'Quote_Report DataLayer
            _quote_ReportCacheItem = Helpers.RENNONOR.DataLayer.Quote_Report.Get(QuoteID)
            If Not _quote_ReportCacheItem.Success Then Throw New Structures.CacheItemException(_quote_ReportCacheItem, False)
            ' The exception's second argument is True here and False for the plain load failures,
            ' so callers can tell a wrong row count from a failed fetch.
            If Not _quote_ReportCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_quote_ReportCacheItem, True)

            'QuoteItem_Report DataLayer
            _quoteItem_ReportCacheItem = Helpers.RENNONOR.DataLayer.QuoteItem_Report.Get(QuoteID)
            If Not _quoteItem_ReportCacheItem.Success Then Throw New Structures.CacheItemException(_quoteItem_ReportCacheItem, False)

            'QuoteOption DataLayer
            _quoteOptionCacheItem = Helpers.RENNONOR.DataLayer.QuoteOption.Get(QuoteID)
            If Not _quoteOptionCacheItem.Success Then Throw New Structures.CacheItemException(_quoteOptionCacheItem, False)

            _reportTitle = "Quotation"
            ' A null quote number or version becomes empty text in the name, so "Q-100" and
            ' version 3 give "ZALRONOR Quotation Q-100 Version 3".
            DocumentFileName = $"ZALRONOR Quotation { _quote_ReportCacheItem.Data.Rows(0).Field(Of String)(Quote_Report.Fields.QUOTENOTEXT)} Version {_quote_ReportCacheItem.Data.Rows(0).Field(Of Integer?)(Quote_Report.Fields.VERSIONNO)}"
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' The line-item table is given as the report's own data, while the header sections
            ' below bind their own tables.
            _report = New RalnoRoReport(PageTypes.A4_Portrait, _quoteItem_ReportCacheItem.Data)

            ' Header and footer are registered before any body section, and the body sections
            ' follow in reading order.
            Me.HeaderFooterSection

            'Quote_Report Section
            Me.Quote_ReportSection()
            Me.Quote_ReportVehicleQtySection()
            Me.Quote_ReportVehicleChassisSection()
            Me.Quote_ReportVehicleBodySection()

            'QuoteItem_Report DisplayItems
            Me.QuoteItem_ReportGrid()

            'QuoteCost DisplayItems
            Me.Quote_CostSection()

            'QuoteOption DisplayItems
            Me.QuoteOptionGrid()

            ' Sign off
            Me.Quote_ReportSignatureSection()
            Me.Quote_ReportReplySection()

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            ' The title set in the constructor feeds the location header.
            _report.AddHeaderSection(CustomCommon.LocationHeader(Me._reportTitle, False))
            _report.AddFooterSection(CustomCommon.StandardFooter(False, False, True, False))
        End Sub

#Region "Individual sections for each row"

        Private Sub Quote_ReportSection()
            Dim readerSection1 As New ListSection(_report.PageType, _quote_ReportCacheItem.Data)

            ' Two side-by-side columns over the same single header row: labels and values on the
            ' left, version and end user on the right.
            Dim readerColumn1 As ListSectionColumn = readerSection1.NewColumn(100, , , 30)
            Dim ReadReaderColumn1 As ListSectionColumn = readerSection1.NewColumn(100, , , 30)

            'Section 1
            readerColumn1.AddItem("Date:", Quote_Report.Fields.QUOTEDATE, , , "{0:dd MMM yyyy}")
            readerColumn1.AddItem("Quotation No:", Quote_Report.Fields.QUOTENO)
            readerColumn1.AddItem("Quotation To:", Quote_Report.Fields.QUOTECONTACTNAME, , , , , , , , , , , , , , , , True)
            ' When a contact name is present the address line gets a blank label, so it reads as a
            ' continuation under "Quotation To:"; with no contact name the address takes that
            ' label itself.
            readerColumn1.AddItem(If(_quote_ReportCacheItem.Data.Rows(0).Field(Of String)(Quote_Report.Fields.QUOTECONTACTNAME) IsNot Nothing, "", "Quotation To:"), Quote_Report.Fields.FULLADDRESS)

            'Section 2
            ReadReaderColumn1.AddItem("", Nothing)
            ReadReaderColumn1.AddItem("Version No:", Quote_Report.Fields.VERSIONNO)
            ReadReaderColumn1.AddItem("End User:", Quote_Report.Fields.ENDCLIENTNAME, , , , , , , , , , , , , , , , True)

            _report.AddSection(readerSection1, SpacerType.Small)
        End Sub

        Private Sub Quote_ReportVehicleQtySection()
            ' White text on the house blue marks the start of the vehicle part of the quote.
            _report.AddTextSection("VEHICLE SPECIFICATION", , AlignmentH.Center, AbstractBorderType.All, True, , , Color.White, CustomCommon.ZALRONORBlue)

            Dim readerSection3 As New ListSection(_report.PageType, _quote_ReportCacheItem.Data)
            Dim ReadReaderColumn3 As ListSectionColumn = readerSection3.NewColumn(100, , , 30)

            'Section 5
            ReadReaderColumn3.AddItem("Quantity:", Quote_Report.Fields.VEHICLEQTY)
            _report.AddSection(readerSection3)
        End Sub

        Private Sub Quote_ReportVehicleChassisSection()
            _report.AddTextSection("Chassis Details:", , , AbstractBorderType.All, True)

            Dim readerSection2 As New ListSection(_report.PageType, _quote_ReportCacheItem.Data) 'readerSection2 - Start
            ' The left column's second argument is 200 where the right column omits it, so the two
            ' columns are set up differently.
            Dim readerColumn2 As ListSectionColumn = readerSection2.NewColumn(100, 200, , 30) 'Get handles on possible elements
            Dim ReadReaderColumn2 As ListSectionColumn = readerSection2.NewColumn(100, , , 30)

            'Section 3
            readerColumn2.AddItem("Make:", Quote_Report.Fields.MANUFACTURERNAME)
            readerColumn2.AddItem("Model:", Quote_Report.Fields.VEHICLEMODELNAME)
            readerColumn2.AddItem("Year:", Quote_Report.Fields.PRODUCTIONYEAR)

            'Section 4
            ReadReaderColumn2.AddItem("Axles:", Quote_Report.Fields.NOOFAXLES)
            ReadReaderColumn2.AddItem("Cab Type:", Quote_Report.Fields.CABTYPENAME)
            ' The pattern groups thousands and keeps up to two decimals, so 18000.5 prints as
            ' "18,000.5" and 12 prints as "12".
            ReadReaderColumn2.AddItem("GVW (tonnes):", Quote_Report.Fields.GVW, , , "{0:###,0.##}")

            _report.AddSection(readerSection2)
        End Sub

        Private Sub Quote_ReportVehicleBodySection()
            _report.AddTextSection("Body Specification:", , , AbstractBorderType.All, True)

            Dim readerSection2 As New ListSection(_report.PageType, _quote_ReportCacheItem.Data) 'readerSection2 - Start
            Dim readerColumn2 As ListSectionColumn = readerSection2.NewColumn(100, 200, , 30) 'Get handles on possible elements
            Dim ReadReaderColumn2 As ListSectionColumn = readerSection2.NewColumn(100, , , 30)

            'Section 3
            readerColumn2.AddItem("Build Type:", Quote_Report.Fields.BUILDTYPENAME)
            ' Length, width and height share the same grouping pattern as GVW.
            ReadReaderColumn2.AddItem("Length (mm):", Quote_Report.Fields.VEHICLELENGTHTEXT, , , "{0:###,0.##}")
            ReadReaderColumn2.AddItem("Width (mm):", Quote_Report.Fields.VEHICLEWIDTHTEXT, , , "{0:###,0.##}")
            ReadReaderColumn2.AddItem("Height (mm):", Quote_Report.Fields.VEHICLEHEIGHTTEXT, , , "{0:###,0.##}")

            _report.AddSection(readerSection2, SpacerType.Small)
        End Sub

#End Region

#Region "GridSection QuoteItem_ReportGrid"
        Private Sub QuoteItem_ReportGrid()
            _report.AddTextSection("QUOTE ITEMS", , AlignmentH.Center, AbstractBorderType.All, True, , , Color.White, CustomCommon.ZALRONORBlue)

            Dim GridSection As New GridSection(_report.PageType, _quoteItem_ReportCacheItem.Data, AbstractBorderType.Bottom)
            ' Line items appear as a two-column grid of type and free-text notes, one row per item
            ' in the line-item table.
            GridSection.AddColumn(QuoteItem_Report.Fields.ITEMTYPENAME, , , , "Type", , , 120, , , , True)
            GridSection.AddColumn(QuoteItem_Report.Fields.NOTES, , , , "Description")

            _report.AddSection(GridSection, SpacerType.Small)
        End Sub
#End Region

#Region "Individual sections For cost visibility"

        Private Sub Quote_CostSection()
            ' A null price compared with > 0 gives Nothing, which If treats as False, so the whole
            ' price block is skipped when both prices are null or not above zero.
            If _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal?)(Quote_Report.Fields.TOTALEXCVAT) > 0 OrElse _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal?)(Quote_Report.Fields.IVAPRICE) > 0 Then
                _report.AddTextSection("QUOTE PRICE", , AlignmentH.Center, AbstractBorderType.All, True, , , Color.White, CustomCommon.ZALRONORBlue)
                If _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal?)(Quote_Report.Fields.TOTALEXCVAT) > 0 Then
                    ' Reading the field as a non-nullable Decimal is reached only after the > 0
                    ' test above, so the value is known to be present; "C" formats it in the
                    ' current culture's currency style.
                    _report.AddTextSection(String.Format("The cost of the above would be: {0} each + VAT.", _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal)(Quote_Report.Fields.TOTALEXCVAT).ToString("C")), , , AbstractBorderType.All, True)
                End If
                ' The two price lines are tested separately, so either can appear alone under the
                ' shared heading.
                If _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal?)(Quote_Report.Fields.IVAPRICE) > 0 Then
                    _report.AddTextSection(String.Format("The Type Approval cost would be: {0} each + VAT.", _quote_ReportCacheItem.Data.Rows(0).Field(Of Decimal)(Quote_Report.Fields.IVAPRICE).ToString("C")), , , AbstractBorderType.All, True)
                End If
            End If
        End Sub

#End Region

#Region "GridSection Optional Items"
        Private Sub QuoteOptionGrid()
            ' The options grid has no heading of its own and directly follows the price block, or
            ' the items grid when no price is shown.
            Dim GridSection As New GridSection(_report.PageType, _quoteOptionCacheItem.Data, AbstractBorderType.Bottom)
            GridSection.AddColumn(QuoteOption.Fields.NOTES, , , , "Option")
            ' "{0:c2}" shows currency with exactly two decimals, so 1250.5 prints as 1,250.50 with
            ' the culture's currency symbol.
            GridSection.AddColumn(QuoteOption.Fields.PRICEEXCVAT, , , , "Price Exc VAT", , , 100, , , "{0:c2}")
            _report.AddSection(GridSection, SpacerType.Small)
        End Sub

#End Region

#Region "Individual sections for signature and reply"
        Private Sub Quote_ReportSignatureSection()
            ' Line breaks are written as <br> markers inside the text; the quoting user's display
            ' name fills {0} and their signature value fills {1}.
            _report.AddTextSection(String.Format("This quote is valid for 15 days.<br><br><br>Regards,<br><br>{0}" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<br><br>{1}<br><br><br>", _quote_ReportCacheItem.Data.Rows(0).Field(Of String)(Quote_Report.Fields.QUOTEBYUSERDISPLAYNAME), _quote_ReportCacheItem.Data.Rows(0).Field(Of String)(Quote_Report.Fields.USERSIGNATURE)), , , AbstractBorderType.All, False, , , , , True)
            ' Fixed disclaimer text with no data fields, drawn without bold, unlike the reply
            ' block.
            _report.AddTextSection("During this very changeable and challenging period in the truck industry, the prices and production dates quoted here are indicative and subject to change. Prices can fluctuate from point of order. In the event of this Harbourside Bodybuilders Ltd will inform you in writing with as much notice as possible.", , , AbstractBorderType.All, False)
        End Sub

        Private Sub Quote_ReportReplySection()
            ' The quote number text fills {0}; both Space(3) results fill {1} and {2}, sitting
            ' between the paired Name/Position and Signature/Date fields on the same line.
            _report.AddTextSection(String.Format("If you would like to go ahead with the above quote {0}, please tick to select any option you require, sign below and return to the above email address or fax to 01632 960000" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<br><br>Name: .................................................{1}Position: ............................................" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<br><br>Signature: ............................................{2}Date: ................................................" & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<br><br>Order No: .............................................", _quote_ReportCacheItem.Data.Rows(0).Field(Of String)(Quote_Report.Fields.QUOTENOTEXT), Helpers.GeneralHelpers.Space(3), Helpers.GeneralHelpers.Space(3)), , , AbstractBorderType.All, True, , , , , True)
        End Sub
#End Region

    End Class
End Namespace
