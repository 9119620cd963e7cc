Imports System.IO
Imports ClosedXML.Excel
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports Xunit

Namespace Reporting.Excel
    ''' <summary>A report of an ...Excel namespace, like the DAL's Excel reports.</summary>
    Public Class SampleReport : Implements IReport
        ''' <summary>
        ''' This report gives three rows; it differs from the PDF one only by its namespace and row
        ''' count.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Sample" Implements IReport.DocumentFileName
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            Return ReportOutputTests.BuildGridReport(3)
        End Function
    End Class
End Namespace

Namespace Reporting.PDF
    ''' <summary>
    ''' 120 rows are enough that the PDF test can expect at least two pages.
    ''' </summary>
    Public Class SampleReport : Implements IReport
        Public ReadOnly Property DocumentFileName As String = "Sample" Implements IReport.DocumentFileName
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            Return ReportOutputTests.BuildGridReport(120)
        End Function
    End Class
End Namespace

Namespace Reporting
    Public Class ReportOutputTests

        ''' <summary>
        ''' Row i holds NAME "Item i", COST i × 1.5 and QTY i / 2. For example, row 3 is "Item 3",
        ''' 4.5 and 1.5.
        ''' </summary>
        Friend Shared Function BuildGridReport(rowCount As Integer) As RalnoRoReport
            Dim data As New DataTable()
            data.Columns.Add("NAME", GetType(String))
            data.Columns.Add("COST", GetType(Decimal))
            data.Columns.Add("QTY", GetType(Decimal))
            For i = 1 To rowCount
                data.Rows.Add("Item " & i, i * 1.5D, i / 2D)
            Next
            Dim report As New RalnoRoReport(PageTypes.A4_Landscape, data)
            ' Client has no value and the yes/no filter is False. The Excel test expects both to
            ' be left out and only Search to be listed.
            report.AddFilterListSection("Client", Nothing, Nothing, False)
            report.AddFilterListSection("Search", "bolt", Nothing, False)
            report.AddFilterListSection("Exclude Consumables?", False, False)
            ' The grid uses 8 as a size argument and labels its summary row "Total".
            Dim grid As New GridSection(report.PageType, data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")
            ' COST is added before NAME, so the output column order follows AddColumn rather than
            ' the DataTable.
            grid.AddColumn("COST", ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Cost", "", Nothing, 90, Nothing, Nothing, "{0:0.00}")
            grid.AddColumn("NAME", ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, headerText:="Name")
            ' "###,0.##" shows decimals only when needed: 1 shows as "1" and 1.5 as "1.5".
            grid.AddColumn("QTY", ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Qty", "", Nothing, 50, Nothing, Nothing, "{0:###,0.##}")
            report.AddSection(grid, SpacerType.Spacer)
            Return report
        End Function

        <Fact>
        Public Sub ExcelReport_SavesWorkbookWithColumnsInOrderAndSum()
            Dim helper As New ReportHelper(New Excel.SampleReport())
            ' A GUID prefix keeps each run's file apart in the shared temp folder.
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & "_" & helper.FileName)
            Try
                helper.Save(path)
                Using workbook As New XLWorkbook(path)
                    Dim sheet = workbook.Worksheet(1)
                    ' Only the set filter is listed: the empty one and the False yes/no one are left out.
                    Assert.Equal("Search", sheet.Cell(1, 1).GetString())
                    ' Row 1 holds the one listed filter and row 3 the headers, so data rows 1 to 3
                    ' are sheet rows 4 to 6.
                    Assert.Equal("Cost", sheet.Cell(3, 1).GetString())
                    Assert.Equal("Name", sheet.Cell(3, 2).GetString())
                    Assert.Equal(4.5, sheet.Cell(6, 1).GetDouble())
                    Assert.Equal("Item 3", sheet.Cell(6, 2).GetString())
                    ' Row 7 is the Sum of COST: 1.5 + 3 + 4.5 = 9.
                    Assert.Equal(9.0, sheet.Cell(7, 1).GetDouble())
                    ' Optional decimals: a whole number shows without the point, as it does in the PDF.
                    Assert.Equal("1", sheet.Cell(5, 3).GetFormattedString())
                    Assert.Equal("1.5", sheet.Cell(6, 3).GetFormattedString())
                End Using
            Finally
                ' The workbook file is deleted whether or not the assertions pass.
                File.Delete(path)
            End Try
        End Sub

        <Fact>
        Public Sub PdfReport_SavesPdfOverSeveralPages()
            Dim helper As New ReportHelper(New PDF.SampleReport())
            ' The file name for the PDF-namespace report ends in .pdf.
            Assert.EndsWith(".pdf", helper.FileName)
            Dim bytes = helper.GetPDFBytes()
            ' A PDF file starts with the ASCII bytes "%PDF".
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(bytes, 0, 4))
            Using stream As New MemoryStream(bytes)
                Using document = PdfSharp.Pdf.IO.PdfReader.Open(stream, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                    ' The PDF is opened in import mode only to count its pages. 120 rows must
                    ' spill past one page.
                    Assert.True(document.PageCount >= 2)
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub EmailAttachment_RendersReportAsPdfFile()
            Dim attachment As New ZALRONOR.Common.Helpers.EmailReportAttachment(New PDF.SampleReport(), ZALRONOR.Common.Helpers.EmailReportAttachment.FileTypeOption.PDF)
            ' The file name is the report's DocumentFileName with .pdf added.
            Assert.Equal("Sample.pdf", attachment.FileName)
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(attachment.ByteData, 0, 4))
        End Sub

        <Fact>
        Public Sub PrintHelper_PrintsReportPages()
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".ps")
            ' Printing to file sends the output to the temp path instead of a printer, so a
            ' non-empty file shows that pages were printed.
            Dim settings As New Printing.PrinterSettings With {.PrintToFile = True, .PrintFileName = path}
            Try
                RalnoRo.WinForms.PrintHelper.PrintReportList(New List(Of IReport) From {New Excel.SampleReport()}, settings)
                Assert.True(New FileInfo(path).Length > 0)
            Finally
                File.Delete(path)
            End Try
        End Sub

    End Class
End Namespace
