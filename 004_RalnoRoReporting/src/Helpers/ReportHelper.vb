Imports System.Drawing.Printing
Imports System.IO
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering

Namespace Helpers

    ''' <summary>
    ''' Generates a report once and writes it out: as its file (PDF, or Excel for a report of an
    ''' Excel namespace) or to a printer.
    ''' </summary>
    Public Class ReportHelper

        Public ReadOnly Property Report As IReport
        Private _document As RalnoRoReport

        Public Sub New(report As IReport)
            Me.Report = report
        End Sub

        ''' <summary>The generated document, made on first use.</summary>
        Public ReadOnly Property Document As RalnoRoReport
            Get
                If _document Is Nothing Then _document = Report.GenerateReport()
                Return _document
            End Get
        End Property

        ''' <summary>True for the reports of an ...Excel namespace, which save as a workbook.</summary>
        Public ReadOnly Property IsExcel As Boolean
            Get
                Dim ns = Report.GetType().Namespace
                Return ns IsNot Nothing AndAlso ns.EndsWith(".Excel", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>The report's file name with the extension of its kind (.xlsx or .pdf).</summary>
        Public ReadOnly Property FileName As String
            Get
                Dim name = Report.DocumentFileName
                For Each c In Path.GetInvalidFileNameChars()
                    name = name.Replace(c, "_"c)
                Next
                Return name & If(IsExcel, ".xlsx", ".pdf")
            End Get
        End Property

        Public Function GetPDFBytes() As Byte()
            Using stream As New MemoryStream()
                Document.SavePdf(stream)
                Return stream.ToArray()
            End Using
        End Function

        Public Function GetExcelBytes() As Byte()
            Using stream As New MemoryStream()
                Document.SaveExcel(stream)
                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>Saves the report as its kind of file.</summary>
        Public Sub Save(filePath As String)
            File.WriteAllBytes(filePath, If(IsExcel, GetExcelBytes(), GetPDFBytes()))
        End Sub

        ''' <summary>Prints the report's pages with the given printer settings.</summary>
        Public Sub Print(printerSettings As PrinterSettings)
            Using printDocument = Document.CreatePrintDocument(printerSettings)
                printDocument.DocumentName = Report.DocumentFileName
                printDocument.Print()
            End Using
        End Sub

    End Class

End Namespace
