Imports System.IO
Imports RalnoRo.Reporting.Interfaces

Namespace Global.ZALRONOR.Common.Helpers
    ''' <summary>
    ''' A report rendered once, when attached, as a PDF or Excel file for an email. FileName is the
    ''' report's document name with the file type's extension.
    ''' </summary>
    Public Class EmailReportAttachment

        Public Enum FileTypeOption
            PDF
            XLSX
        End Enum

        Public ReadOnly Property FileName As String
        Public ReadOnly Property ByteData As Byte()

        ''' <summary>
        ''' A new stream over the rendered bytes on each read, for a mail attachment to own.
        ''' </summary>
        Public ReadOnly Property MemoryStream As MemoryStream
            Get
                Return New MemoryStream(ByteData)
            End Get
        End Property

        ''' <summary>
        ''' Builds the report at once, so a data error (CacheItemException) reaches the caller here.
        ''' </summary>
        Public Sub New(report As IReport, fileType As FileTypeOption)
            Dim document = report.GenerateReport()
            Using stream As New MemoryStream
                If fileType = FileTypeOption.PDF Then
                    document.SavePdf(stream)
                    FileName = report.DocumentFileName & ".pdf"
                Else
                    document.SaveExcel(stream)
                    FileName = report.DocumentFileName & ".xlsx"
                End If
                ByteData = stream.ToArray()
            End Using
        End Sub

    End Class
End Namespace
