Imports System.Drawing.Printing
Imports System.IO
Imports ClosedXML.Excel
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Rendering

    Partial Public Class RalnoRoReport

#Region "Layout"

        ''' <summary>Measures with PDFsharp and the same font the PDF is drawn with.</summary>
        Private Class PdfMeasurer
            Implements ITextMeasurer

            ''' <summary>
            ''' A context used only for measuring, in points with y growing downwards, as on the PDF
            ''' pages; it is never drawn onto a page.
            ''' </summary>
            Private ReadOnly _gfx As XGraphics = XGraphics.CreateMeasureContext(New XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards)
            ''' <summary>
            ''' The font cache for this measurer, keyed as in PdfFont.
            ''' </summary>
            Private ReadOnly _fonts As New Dictionary(Of String, XFont)

            Public Function TextWidth(text As String, fontSize As Double, bold As Boolean) As Double Implements ITextMeasurer.TextWidth
                If String.IsNullOrEmpty(text) Then Return 0
                Return _gfx.MeasureString(text, PdfFont(_fonts, fontSize, bold)).Width
            End Function
        End Class

        ''' <summary>
        ''' Keeps one XFont per size and weight, keyed as size and bold joined by "|", for example 9
        ''' and True gives "9|True".
        ''' </summary>
        Private Shared Function PdfFont(cache As Dictionary(Of String, XFont), size As Double, bold As Boolean) As XFont
            Dim key = size & "|" & bold
            Dim font As XFont = Nothing
            If Not cache.TryGetValue(key, font) Then
                font = New XFont(FontResolver.FAMILY_NAME, size, If(bold, XFontStyleEx.Bold, XFontStyleEx.Regular))
                cache(key) = font
            End If
            Return font
        End Function

        ''' <summary>
        ''' The resolver must be installed before PdfMeasurer makes its first XFont. Each output
        ''' method lays the report out again through this function.
        ''' </summary>
        Private Function Layout() As ReportLayout
            FontResolver.Install()
            Return New ReportLayout(Me, New PdfMeasurer())
        End Function

        ''' <summary>
        ''' pageIndex counts from zero, so the first of 3 pages puts "1" in place of the page number
        ''' token and "3" in place of the page count token.
        ''' </summary>
        Private Shared Function PageText(op As DrawOp, pageIndex As Integer, pageCount As Integer) As String
            Return op.Text.Replace(ReportLayout.PAGE_NUMBER_TOKEN, (pageIndex + 1).ToString()).Replace(ReportLayout.PAGE_COUNT_TOKEN, pageCount.ToString())
        End Function

#End Region

#Region "PDF"

        ''' <summary>Writes the report as a PDF document.</summary>
        Public Sub SavePdf(stream As Stream)
            Dim pages = Layout()
            Using document As New PdfDocument()
                Dim fonts As New Dictionary(Of String, XFont)
                Dim images As New Dictionary(Of Image, XImage)
                ' Each laid-out page becomes one PDF page of the layout's size in points.
                For p = 0 To pages.Pages.Count - 1
                    Dim page = document.AddPage()
                    page.Width = XUnit.FromPoint(pages.PageWidth)
                    page.Height = XUnit.FromPoint(pages.PageHeight)
                    Using gfx = XGraphics.FromPdfPage(page)
                        For Each op In pages.Pages(p)
                            Dim color = XColor.FromArgb(op.Color.A, op.Color.R, op.Color.G, op.Color.B)
                            Select Case op.Kind
                                Case DrawKind.Text
                                    ' Right and Center map to their own formats; every other
                                    ' alignment draws from the top left.
                                    Dim format = If(op.Align = AlignmentH.Right, XStringFormats.TopRight, If(op.Align = AlignmentH.Center, XStringFormats.TopCenter, XStringFormats.TopLeft))
                                    gfx.DrawString(PageText(op, p, pages.Pages.Count), PdfFont(fonts, op.FontSize, op.Bold), New XSolidBrush(color), New XRect(op.X, op.Y, op.W, op.H), format)
                                Case DrawKind.Line
                                    ' For a line, W and H are the end point, not a size; Fill and
                                    ' Picture use them as width and height.
                                    gfx.DrawLine(New XPen(color, op.LineWidth), op.X, op.Y, op.W, op.H)
                                Case DrawKind.Fill
                                    gfx.DrawRectangle(New XSolidBrush(color), op.X, op.Y, op.W, op.H)
                                Case DrawKind.Picture
                                    Dim picture As XImage = Nothing
                                    ' The cache is keyed by Image reference, so an image used on
                                    ' several pages is turned into PNG and loaded only once.
                                    If Not images.TryGetValue(op.Image, picture) Then
                                        Dim png As New MemoryStream()
                                        op.Image.Save(png, Imaging.ImageFormat.Png)
                                        png.Position = 0
                                        picture = XImage.FromStream(png)
                                        images(op.Image) = picture
                                    End If
                                    gfx.DrawImage(picture, op.X, op.Y, op.W, op.H)
                            End Select
                        Next
                    End Using
                Next
                ' False leaves the caller's stream open after the save.
                document.Save(stream, False)
            End Using
        End Sub

#End Region

#Region "Printing"

        ''' <summary>A print document that draws the report's pages on A4 in the report's orientation.</summary>
        Public Function CreatePrintDocument(Optional printerSettings As PrinterSettings = Nothing) As PrintDocument
            Dim pages = Layout()
            Dim printDocument As New PrintDocument()
            ' Printer first: setting it replaces the page settings made below.
            If printerSettings IsNot Nothing Then printDocument.PrinterSettings = printerSettings
            ' Landscape is set after the printer because assigning PrinterSettings replaces these
            ' page settings.
            printDocument.DefaultPageSettings.Landscape = (PageType = PageTypes.A4_Landscape)
            ' Only a printer that lists A4 gets it; otherwise the printer's default paper is kept.
            Dim a4 = printDocument.PrinterSettings.PaperSizes.Cast(Of PaperSize)().FirstOrDefault(Function(s) s.Kind = PaperKind.A4)
            If a4 IsNot Nothing Then printDocument.DefaultPageSettings.PaperSize = a4
            ' The two handlers below capture these variables and share them across one print run.
            Dim pageIndex = 0, lastPage = 0
            AddHandler printDocument.BeginPrint,
                Sub()
                    ' A page range chosen in the print dialog (PrintHelper offers one) prints only those pages.
                    Dim settings = printDocument.PrinterSettings
                    Dim somePages = settings.PrintRange = PrintRange.SomePages
                    pageIndex = If(somePages, Math.Max(settings.FromPage, 1) - 1, 0)
                    ' For example, with FromPage 2, ToPage 10 and 4 pages, printing starts at
                    ' index 1 and stops at index 3; a FromPage of 0 is raised to 1. The handler
                    ' runs at the start of every print run, so the same document can be printed
                    ' again.
                    lastPage = If(somePages, Math.Min(settings.ToPage, pages.Pages.Count), pages.Pages.Count) - 1
                End Sub
            AddHandler printDocument.PrintPage,
                Sub(sender, e)
                    ' Drawn in points, from the page's corner rather than the printable area's.
                    e.Graphics.PageUnit = GraphicsUnit.Point
                    ' HardMarginX and HardMarginY are in hundredths of an inch, and 0.72 turns
                    ' them into points, so a margin of 25 moves the origin back by 18 points.
                    e.Graphics.TranslateTransform(-e.PageSettings.HardMarginX * 0.72F, -e.PageSettings.HardMarginY * 0.72F)
                    ' The scale is 1 because the page unit is already points. If the range holds
                    ' no page, this prints one blank page and then stops.
                    If pageIndex <= lastPage Then DrawPage(e.Graphics, pages, pageIndex, 1.0F)
                    pageIndex += 1
                    e.HasMorePages = pageIndex <= lastPage
                End Sub
            Return printDocument
        End Function

        ''' <summary>The report's pages as pictures, for showing on screen (zoom 1 = 96 pixels an inch).</summary>
        Public Function RenderPageImages(Optional zoom As Single = 1.0F) As List(Of Bitmap)
            Dim pages = Layout()
            Dim images As New List(Of Bitmap)
            For p = 0 To pages.Pages.Count - 1
                ' At 96 pixels an inch and 72 points an inch, a page 720 points wide at zoom 1
                ' gives a bitmap 960 pixels wide.
                Dim bitmap As New Bitmap(CInt(pages.PageWidth * zoom * 96 / 72), CInt(pages.PageHeight * zoom * 96 / 72))
                ' The resolution is set to 96 so that pixels, and not the bitmap's stored DPI, set
                ' the size of what is drawn.
                bitmap.SetResolution(96, 96)
                Using g = Graphics.FromImage(bitmap)
                    g.Clear(Color.White)
                    g.PageUnit = GraphicsUnit.Pixel
                    DrawPage(g, pages, p, zoom * 96.0F / 72.0F)
                End Using
                images.Add(bitmap)
            Next
            Return images
        End Function

        ''' <summary>
        ''' The same string is measured with the layout's measurer and with GDI+, and the two widths
        ''' are compared to fit the printed font to the layout.
        ''' </summary>
        Private Const SAMPLE_TEXT As String = "Sample text 0123456789"

        ''' <summary>Draws a laid-out page; scale is the graphics' units per point (all sizes are given in those units).</summary>
        Private Shared Sub DrawPage(g As Graphics, pages As ReportLayout, pageIndex As Integer, scale As Single)
            ' S turns a layout value in points into the graphics' units; for example, at scale 2 a
            ' width of 10 becomes 20.
            Dim S = Function(value As Double) CSng(value * scale)
            ' Fonts are cached for this page only and disposed in the Finally block, even if
            ' drawing throws.
            Dim fonts As New Dictionary(Of String, Font)
            Try
                For Each op In pages.Pages(pageIndex)
                    Select Case op.Kind
                        Case DrawKind.Text
                            Dim key = op.FontSize & "|" & op.Bold
                            Dim font As Font = Nothing
                            If Not fonts.TryGetValue(key, font) Then
                                ' World units make the font size follow the same units S produces,
                                ' whether the page unit is points or pixels.
                                font = New Font(FontResolver.FAMILY_NAME, S(op.FontSize), If(op.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.World)
                                ' Shrink the printer font where it runs wider than the font the page was laid out with.
                                Dim laidOut = S(pages.Measurer.TextWidth(SAMPLE_TEXT, op.FontSize, op.Bold))
                                Dim printed = g.MeasureString(SAMPLE_TEXT, font).Width
                                ' For example, if the layout width is 100, the printed width is
                                ' 110 and the size is 10, the font is remade at about 9.09. The
                                ' check laidOut > 0 also makes printed positive, so the division
                                ' is defined.
                                If printed > laidOut AndAlso laidOut > 0 Then
                                    Dim wider = font
                                    font = New Font(wider.FontFamily, S(op.FontSize * laidOut / printed), wider.Style, GraphicsUnit.World)
                                    wider.Dispose()
                                End If
                                fonts(key) = font
                            End If
                            ' The text stays on one line and may run past its box, because the
                            ' layout has already placed it.
                            Using brush As New SolidBrush(op.Color), format As New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
                                format.Alignment = If(op.Align = AlignmentH.Right, StringAlignment.Far, If(op.Align = AlignmentH.Center, StringAlignment.Center, StringAlignment.Near))
                                g.DrawString(PageText(op, pageIndex, pages.Pages.Count), font, brush, New RectangleF(S(op.X), S(op.Y), S(op.W), S(op.H)), format)
                            End Using
                        Case DrawKind.Line
                            Using pen As New Pen(op.Color, S(op.LineWidth))
                                ' W and H are the line's end point here as well.
                                g.DrawLine(pen, S(op.X), S(op.Y), S(op.W), S(op.H))
                            End Using
                        Case DrawKind.Fill
                            Using brush As New SolidBrush(op.Color)
                                g.FillRectangle(brush, S(op.X), S(op.Y), S(op.W), S(op.H))
                            End Using
                        Case DrawKind.Picture
                            ' Pictures are drawn straight from the Image object, with no PNG
                            ' conversion.
                            g.DrawImage(op.Image, S(op.X), S(op.Y), S(op.W), S(op.H))
                    End Select
                Next
            Finally
                For Each font In fonts.Values
                    font.Dispose()
                Next
            End Try
        End Sub

#End Region

#Region "Excel"

        ''' <summary>
        ''' Writes the report as a workbook: one sheet, the title, filters and list items as
        ''' label / value rows, and each grid as a table of its columns with its total row.
        ''' </summary>
        Public Sub SaveExcel(stream As Stream)
            Using workbook As New XLWorkbook()
                Dim sheet = workbook.Worksheets.Add("Report")
                Dim row = 1
                ' Holds the widest width any grid asked for in each column; it is applied only
                ' after every section is written.
                Dim columnWidths As New Dictionary(Of Integer, Double)
                If Header IsNot Nothing AndAlso Not String.IsNullOrEmpty(Header.TitleText) Then
                    sheet.Cell(row, 1).Value = Header.TitleText
                    sheet.Cell(row, 1).Style.Font.Bold = True
                    ' Without a set title size, the title uses size 13.
                    sheet.Cell(row, 1).Style.Font.FontSize = If(Header.TitleFontSize, 13)
                    row += 1
                    If Not String.IsNullOrEmpty(Header.SubTitleText) Then sheet.Cell(row, 1).Value = Header.SubTitleText : row += 1
                    ' One blank row follows the title block; with a title and a subtitle, the
                    ' sections start on row 4.
                    row += 1
                End If
                ' Each entry pairs a section with the spacer that follows it; a section of any
                ' other kind writes nothing, but its spacer can still add a row.
                For Each entry In Sections
                    Dim grid = TryCast(entry.Key, GridSection)
                    Dim list = TryCast(entry.Key, ListSection)
                    Dim text = TryCast(entry.Key, TextSection)
                    Dim filters = TryCast(entry.Key, FilterListSection)
                    If grid IsNot Nothing Then
                        row = WriteGrid(sheet, grid, row, columnWidths)
                    ElseIf list IsNot Nothing Then
                        For Each column In list.Columns
                            For Each item In column.Items
                                Dim value = item.ValueText(list.Data)
                                ' An item marked HideIfEmpty writes no row when its value text is
                                ' empty.
                                If item.HideIfEmpty AndAlso value = "" Then Continue For
                                sheet.Cell(row, 1).Value = item.Label
                                sheet.Cell(row, 1).Style.Font.Bold = True
                                sheet.Cell(row, 2).Value = value
                                row += 1
                            Next
                        Next
                    ElseIf text IsNot Nothing Then
                        sheet.Cell(row, 1).Value = text.Text
                        sheet.Cell(row, 1).Style.Font.Bold = text.Bold
                        row += 1
                    ElseIf filters IsNot Nothing Then
                        For Each line In filters.Lines
                            sheet.Cell(row, 1).Value = line.Key
                            sheet.Cell(row, 1).Style.Font.Bold = True
                            sheet.Cell(row, 2).Value = line.Value
                            row += 1
                        Next
                    End If
                    ' Any spacer other than None becomes one blank row, whatever its kind.
                    If entry.Value <> SpacerType.None Then row += 1
                Next
                For Each width In columnWidths
                    sheet.Column(width.Key).Width = width.Value
                Next
                workbook.SaveAs(stream)
            End Using
        End Sub

        ''' <summary>
        ''' Writes the header row, the data rows and the total row from the given row, and returns
        ''' the next free row.
        ''' </summary>
        Private Shared Function WriteGrid(sheet As IXLWorksheet, grid As GridSection, row As Integer, columnWidths As Dictionary(Of Integer, Double)) As Integer
            Dim columns = grid.Columns
            If Not grid.HideColumnHeaders Then
                For c = 0 To columns.Count - 1
                    Dim cell = sheet.Cell(row, c + 1)
                    ' Excel breaks lines in a wrapped cell on LF, so CRLF in a header becomes LF.
                    cell.Value = If(columns(c).Header, "").Replace(vbCrLf, vbLf)
                    cell.Style.Font.Bold = True
                    cell.Style.Alignment.WrapText = True
                    cell.Style.Alignment.Horizontal = ExcelAlignment(columns(c).Alignment)
                    ' The header is grey unless the grid has its own BackColor, in which case the
                    ' text turns white.
                    cell.Style.Fill.BackgroundColor = XLColor.FromColor(If(grid.BackColor, ReportLayout.HeaderGrey))
                    If grid.BackColor.HasValue Then cell.Style.Font.FontColor = XLColor.White
                    ' For example, a column Width of 90 gives 18, and a column without a width
                    ' also gets 18.
                    Dim width = If(columns(c).Width.HasValue, columns(c).Width.Value / 5.0, 18)
                    If Not columnWidths.ContainsKey(c + 1) OrElse columnWidths(c + 1) < width Then columnWidths(c + 1) = width
                Next
                row += 1
            End If
            If grid.Data IsNot Nothing Then
                For Each dataRow As DataRow In grid.Data.Rows
                    ' A deleted row's fields can't be read, so deleted rows are skipped.
                    If dataRow.RowState = DataRowState.Deleted Then Continue For
                    For c = 0 To columns.Count - 1
                        ' A column with no FieldName gets an empty cell, which SetCell still
                        ' aligns.
                        Dim value = If(columns(c).FieldName Is Nothing, Nothing, dataRow(columns(c).FieldName))
                        SetCell(sheet.Cell(row, c + 1), value, columns(c))
                    Next
                    row += 1
                Next
            End If
            If grid.HasTotalRow Then
                For c = 0 To columns.Count - 1
                    Dim cell = sheet.Cell(row, c + 1)
                    ' A column with a sum shows it; otherwise the first column shows TotalText and
                    ' the others show their summary text.
                    Dim total = grid.ColumnSum(columns(c))
                    If total.HasValue Then
                        SetCell(cell, total.Value, columns(c))
                    ElseIf c = 0 Then
                        cell.Value = If(grid.TotalText, "")
                    Else
                        cell.Value = grid.SummaryCellText(columns(c))
                    End If
                    cell.Style.Font.Bold = True
                    cell.Style.Border.TopBorder = XLBorderStyleValues.Thin
                Next
                row += 1
            End If
            Return row
        End Function

        ''' <summary>Numbers and dates go in as such, with the column's format turned into an Excel number format; the rest as text.</summary>
        Private Shared Sub SetCell(cell As IXLCell, value As Object, column As GridColumn)
            cell.Style.Alignment.Horizontal = ExcelAlignment(column.Alignment)
            ' Null and DBNull leave the cell empty but aligned.
            If value Is Nothing OrElse IsDBNull(value) Then Return
            Dim excelFormat = ExcelNumberFormat(column.Format)
            If TypeOf value Is Boolean Then
                ' Booleans are written as "Yes" and "No" text, not as Excel booleans.
                cell.Value = If(CBool(value), "Yes", "No")
            ElseIf TypeOf value Is Date Then
                cell.Value = CDate(value)
                ' A date column without a format that converts shows the date as "dd mmm yyyy".
                cell.Style.NumberFormat.Format = If(excelFormat, "dd mmm yyyy")
            ElseIf TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then
                cell.Value = Convert.ToDouble(value)
                ' Excel prints the point of "0.##" even without decimals: a whole number takes the part before it.
                Dim point = If(excelFormat Is Nothing, -1, excelFormat.IndexOf("."c))
                ' For example, "{0:###,0.##}" becomes "###,0.##"; the value 12 then gets "###,0",
                ' while 12.5 keeps the full format.
                If point >= 0 AndAlso excelFormat.Substring(point + 1).All(Function(ch) ch = "#"c) AndAlso Convert.ToDecimal(value) = Decimal.Truncate(Convert.ToDecimal(value)) Then excelFormat = excelFormat.Substring(0, point)
                If excelFormat IsNot Nothing Then cell.Style.NumberFormat.Format = excelFormat
            Else
                ' Any other type is written as the text that GridSection.FormatValue gives.
                cell.Value = GridSection.FormatValue(value, column.Format, column.ColumnType)
            End If
        End Sub

        ''' <summary>".NET" format "{0:c2}", "{0:n0}", "{0:f0}", "{0:###,0.##}", "{0:dd MMM yyyy HH:mm}" as an Excel number format.</summary>
        Private Shared Function ExcelNumberFormat(format As String) As String
            If String.IsNullOrEmpty(format) Then Return Nothing
            Dim spec = format.Trim()
            ' Only formats written as "{0:...}" are converted; anything else returns Nothing, and
            ' the cell keeps Excel's default format.
            If spec.StartsWith("{0:") AndAlso spec.EndsWith("}") Then spec = spec.Substring(3, spec.Length - 4) Else Return Nothing
            ' These are standard specifiers c, n and f with up to two digits of precision; with no
            ' digits, two decimals are used, so "{0:n0}" gives "#,##0" and "{0:f}" gives "0.00".
            If spec.Length >= 1 AndAlso spec.Length <= 3 AndAlso "cCnNfF".Contains(spec(0)) AndAlso spec.Substring(1).All(AddressOf Char.IsDigit) Then
                Dim digits = If(spec.Length > 1, Integer.Parse(spec.Substring(1)), 2)
                Dim decimals = If(digits > 0, "." & New String("0"c, digits), "")
                Select Case Char.ToLower(spec(0))
                    Case "c"c
                        ' The symbol is quoted so that Excel shows it literally; it comes from the
                        ' current culture at the time of saving.
                        Return """" & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & """#,##0" & decimals
                    Case "n"c
                        Return "#,##0" & decimals
                    Case Else
                        Return "0" & decimals
                End Select
            End If
            If spec = "d" Then Return "dd/mm/yyyy"
            If spec.Contains("y") OrElse spec.Contains("M") OrElse spec.Contains("H") Then
                ' For example, "dd MMM yyyy HH:mm" becomes "dd mmm yyyy hh:mm".
                Return spec.Replace("MMM", "mmm").Replace("MM", "mm").Replace("HH", "hh")
            End If
            ' A pattern made only of "#", "0", "," and "." passes through unchanged.
            If spec.Replace("#", "").Replace("0", "").Replace(",", "").Replace(".", "") = "" Then Return spec
            Return Nothing
        End Function

        Private Shared Function ExcelAlignment(alignment As AlignmentH) As XLAlignmentHorizontalValues
            Select Case alignment
                Case AlignmentH.Right : Return XLAlignmentHorizontalValues.Right
                Case AlignmentH.Center : Return XLAlignmentHorizontalValues.Center
                ' Any alignment other than Right and Center is written as Left.
                Case Else : Return XLAlignmentHorizontalValues.Left
            End Select
        End Function

#End Region

    End Class

End Namespace
