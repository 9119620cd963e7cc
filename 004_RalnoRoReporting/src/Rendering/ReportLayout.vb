Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Rendering

    ''' <summary>One drawing step of a laid-out page, in points from the page's top left corner.</summary>
    Friend Class DrawOp
        ''' <summary>
        ''' What each field means depends on Kind: a Text op uses the box X, Y, W, H with font and
        ''' alignment, a Fill op paints the box, a Picture op scales Image into it, and a Line op
        ''' treats X, Y as its start and W, H as its end point.
        ''' </summary>
        Public Kind As DrawKind
        Public X, Y, W, H As Double
        Public Text As String
        Public FontSize As Double
        Public Bold As Boolean
        ''' <summary>
        ''' Black and a half-point width are what an op gets when its builder does not set them.
        ''' </summary>
        Public Color As Color = Color.Black
        Public Align As AlignmentH
        Public Image As Image
        Public LineWidth As Double = 0.5
    End Class

    Friend Enum DrawKind
        Text
        Line
        Fill
        Picture
    End Enum

    ''' <summary>Measures text as it will be drawn.</summary>
    Friend Interface ITextMeasurer
        ''' <summary>
        ''' Returns the drawn width in the same point units the layout uses for page and column
        ''' widths; Wrap relies on it for every break decision.
        ''' </summary>
        Function TextWidth(text As String, fontSize As Double, bold As Boolean) As Double
    End Interface

    ''' <summary>
    ''' Lays a report out on pages once, as lists of drawing steps that the PDF writer and the
    ''' printer both replay, so the file and the printout look the same.
    ''' </summary>
    Friend Class ReportLayout

        ''' <summary>
        ''' The footer is laid out once, before the page count is known, so its page label keeps
        ''' these tokens literally in its Text.
        ''' </summary>
        Public Const PAGE_NUMBER_TOKEN As String = "{page}"
        Public Const PAGE_COUNT_TOKEN As String = "{pages}"
        ''' <summary>
        ''' MARGIN is kept clear on all four sides; PAD is the inner gap between a cell or list
        ''' item's edge and its text.
        ''' </summary>
        Private Const MARGIN As Double = 28
        Private Const PAD As Double = 2
        Friend Shared ReadOnly HeaderGrey As Color = Color.FromArgb(230, 230, 230)

        ''' <summary>
        ''' Set from the page type in the constructor: A4 is 595.28 by 841.89 points, and landscape
        ''' swaps the two.
        ''' </summary>
        Public ReadOnly Property PageWidth As Double
        Public ReadOnly Property PageHeight As Double
        ''' <summary>
        ''' One list of drawing steps per page, in drawing order, so fills added before text stay
        ''' underneath it.
        ''' </summary>
        Public ReadOnly Property Pages As New List(Of List(Of DrawOp))

        Private ReadOnly _report As RalnoRoReport
        Private ReadOnly _measurer As ITextMeasurer

        Public ReadOnly Property Measurer As ITextMeasurer
            Get
                Return _measurer
            End Get
        End Property
        ''' <summary>
        ''' Built once by LayoutHeader and LayoutFooter, then copied into each page by NewPage; the
        ''' copied lists hold the same DrawOp objects, so changing one changes it on every page.
        ''' </summary>
        Private ReadOnly _headerOps As New List(Of DrawOp)
        Private ReadOnly _footerOps As New List(Of DrawOp)
        ''' <summary>
        ''' _y is the cursor, the top of the next thing to place on the current page, and it moves
        ''' between _bodyTop and _bodyBottom.
        ''' </summary>
        Private _bodyTop, _bodyBottom, _y As Double
        Private _ops As List(Of DrawOp)

        ''' <summary>
        ''' Header and footer must be laid out before NewPage, because NewPage copies their ops and
        ''' starts the cursor at _bodyTop. With no header or footer on portrait A4 the body runs
        ''' from 28 to 813.89.
        ''' </summary>
        Public Sub New(report As RalnoRoReport, measurer As ITextMeasurer)
            _report = report
            _measurer = measurer
            If report.PageType = PageTypes.A4_Landscape Then
                PageWidth = 841.89 : PageHeight = 595.28
            Else
                PageWidth = 595.28 : PageHeight = 841.89
            End If
            _bodyTop = MARGIN + LayoutHeader()
            _bodyBottom = PageHeight - MARGIN - LayoutFooter()
            NewPage()
            ' Sections are laid out in the order they were added. A section of none of the four
            ' handled kinds adds nothing but its spacer.
            For Each entry In report.Sections
                Dim grid = TryCast(entry.Key, GridSection)
                If grid IsNot Nothing Then LayoutGrid(grid)
                Dim list = TryCast(entry.Key, ListSection)
                If list IsNot Nothing Then LayoutList(list)
                Dim text = TryCast(entry.Key, TextSection)
                If text IsNot Nothing Then LayoutText(text)
                Dim filters = TryCast(entry.Key, FilterListSection)
                If filters IsNot Nothing Then LayoutFilters(filters)
                LayoutSpacer(entry.Value)
            Next
        End Sub

        ''' <summary>
        ''' For portrait A4 this is 595.28 - 56 = 539.28 points.
        ''' </summary>
        Private ReadOnly Property ContentWidth As Double
            Get
                Return PageWidth - 2 * MARGIN
            End Get
        End Property

        Private Shared Function LineHeight(fontSize As Double) As Double
            ' Line spacing is a quarter more than the font size, so 9-point text takes 11.25
            ' points per line.
            Return fontSize * 1.25
        End Function

#Region "Pages"

        Private Sub NewPage()
            ' Each new page starts with its own list holding the header and footer steps, and the
            ' cursor goes back to the top of the body.
            _ops = New List(Of DrawOp)(_headerOps)
            _ops.AddRange(_footerOps)
            Pages.Add(_ops)
            _y = _bodyTop
        End Sub

        ''' <summary>Starts a new page when height does not fit below the cursor (unless the page is still empty).</summary>
        Private Function EnsureSpace(height As Double) As Boolean
            ' The check on _y > _bodyTop stops a block taller than a whole page from opening empty
            ' pages forever; it is placed on the fresh page and runs past the bottom. With _y at
            ' 800, a height of 20 and a bottom at 813.89, 820 exceeds it and a page is started.
            If _y + height > _bodyBottom AndAlso _y > _bodyTop Then
                NewPage()
                ' True tells the caller that a page was started, which LayoutGrid uses to repeat
                ' the column headers.
                Return True
            End If
            Return False
        End Function

        Private Shared Function TextOp(text As String, x As Double, y As Double, w As Double, size As Double, bold As Boolean, color As Color, align As AlignmentH) As DrawOp
            ' H is set to one line's height, so a text op's box covers a single line.
            Return New DrawOp With {.Kind = DrawKind.Text, .Text = text, .X = x, .Y = y, .W = w, .H = LineHeight(size), .FontSize = size, .Bold = bold, .Color = color, .Align = align}
        End Function

        Private Shared Function LineOp(x1 As Double, y1 As Double, x2 As Double, y2 As Double, color As Color, Optional width As Double = 0.5) As DrawOp
            ' W and H carry the end point (x2, y2), not a size; LayoutList relies on this when it
            ' shifts line ops down.
            Return New DrawOp With {.Kind = DrawKind.Line, .X = x1, .Y = y1, .W = x2, .H = y2, .Color = color, .LineWidth = width}
        End Function

        Private Shared Function FillOp(x As Double, y As Double, w As Double, h As Double, color As Color) As DrawOp
            Return New DrawOp With {.Kind = DrawKind.Fill, .X = x, .Y = y, .W = w, .H = h, .Color = color}
        End Function

        ''' <summary>Adds the lines of a wrapped text from top y; returns the height used.</summary>
        Private Function AddLines(target As List(Of DrawOp), lines As List(Of String), x As Double, y As Double, w As Double, size As Double, bold As Boolean, color As Color, align As AlignmentH) As Double
            ' Line i is placed i line heights below y; an empty list adds nothing and returns 0,
            ' so callers that need a minimum height use Math.Max(count, 1).
            For i = 0 To lines.Count - 1
                target.Add(TextOp(lines(i), x, y + i * LineHeight(size), w, size, bold, color, align))
            Next
            Return lines.Count * LineHeight(size)
        End Function

        ''' <summary>Splits text into lines no wider than width: at line breaks, then between words, then inside a word too long for a line.</summary>
        Public Function Wrap(text As String, size As Double, bold As Boolean, width As Double) As List(Of String)
            Dim result As New List(Of String)
            ' Null or empty text gives no lines at all, not one empty line.
            If String.IsNullOrEmpty(text) Then Return result
            ' CRLF and lone CR are turned into LF first, so each hard break starts a new paragraph
            ' whatever the source style.
            For Each paragraph In text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
                paragraph = paragraph.Replace(vbTab, " ").TrimEnd()
                Dim line = ""
                ' Splitting on single spaces keeps runs of spaces as empty words, so such runs
                ' survive inside a line.
                For Each word In paragraph.Split(" "c)
                    Dim candidate = If(line = "", word, line & " " & word)
                    ' Words are added greedily while the joined line still measures within width.
                    If _measurer.TextWidth(candidate, size, bold) <= width Then
                        line = candidate
                        Continue For
                    End If
                    ' The line that was full is emitted and the word that did not fit starts the
                    ' next line.
                    If line <> "" Then result.Add(line)
                    line = word
                    ' A word wider than the line is cut into the longest leading piece that fits,
                    ' and the rest goes on. At 10 points per character and width 50, "abcdefgh"
                    ' (80) is cut to "abcde", leaving "fgh". A piece never gets shorter than one
                    ' character, so one glyph wider than width stays whole.
                    While line.Length > 1 AndAlso _measurer.TextWidth(line, size, bold) > width
                        Dim cut = line.Length - 1
                        While cut > 1 AndAlso _measurer.TextWidth(line.Substring(0, cut), size, bold) > width
                            cut -= 1
                        End While
                        result.Add(line.Substring(0, cut))
                        line = line.Substring(cut)
                    End While
                Next
                ' The last line of every paragraph is added even when empty, so a blank paragraph
                ' still takes a line's height.
                result.Add(line)
            Next
            Return result
        End Function

#End Region

#Region "Header and footer"

        ''' <summary>Lays out the header once (it repeats on every page); returns its height.</summary>
        Private Function LayoutHeader() As Double
            ' A report with no header gets height 0, so the body starts right at the top margin.
            Dim header = _report.Header
            If header Is Nothing Then Return 0

            Dim logoWidth As Double = 0, logoHeight As Double = 0
            If header.Logo IsNot Nothing AndAlso header.Logo.Height > 0 Then
                ' The logo is 40 points tall times LogoScaleFactor, or 1 when that factor is not
                ' positive. Its width follows the image's aspect ratio and is capped at 200 with
                ' the height reduced to match. A 400 by 100 image at factor 2 is 80 by 320, then
                ' capped to 50 by 200.
                logoHeight = 40 * CDbl(If(header.LogoScaleFactor > 0, header.LogoScaleFactor, 1D))
                logoWidth = logoHeight * header.Logo.Width / header.Logo.Height
                If logoWidth > 200 Then logoHeight *= 200 / logoWidth : logoWidth = 200
                ' Any alignment not listed below puts the logo against the right margin.
                Dim logoX = MARGIN + ContentWidth - logoWidth
                Select Case header.LogoAlignment
                    Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                        logoX = MARGIN
                    Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                        logoX = MARGIN + (ContentWidth - logoWidth) / 2
                End Select
                _headerOps.Add(New DrawOp With {.Kind = DrawKind.Picture, .Image = header.Logo, .X = logoX, .Y = MARGIN, .W = logoWidth, .H = logoHeight})
            End If

            Dim textX = MARGIN
            ' The text area always gives up the logo width plus a 10-point gap, but it moves right
            ' only when the logo sits on the left; with a centred or right logo the text starts at
            ' the margin.
            Dim textWidth = ContentWidth - If(logoWidth > 0, logoWidth + 10, 0)
            Select Case header.LogoAlignment
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    If logoWidth > 0 Then textX += logoWidth + 10
            End Select

            Dim y = MARGIN
            ' Title defaults to 13-point bold and subtitle to 10-point; each is wrapped to the
            ' text width and stacked under the one before.
            Dim titleSize = If(header.TitleFontSize, 13)
            y += AddLines(_headerOps, Wrap(header.TitleText, titleSize, True, textWidth), textX, y, textWidth, titleSize, True, Color.Black, AlignmentH.Left)
            Dim subTitleSize = If(header.SubTitleFontSize, 10)
            y += AddLines(_headerOps, Wrap(header.SubTitleText, subTitleSize, False, textWidth), textX, y, textWidth, subTitleSize, False, Color.Black, AlignmentH.Left)

            ' The left column is 200 points wide unless set; the right column takes the rest after
            ' a 10-point gap and is right-aligned. Both start 2 points below the subtitle, and the
            ' cursor moves by the taller of the two.
            Dim leftWidth As Double = If(header.LeftColumnWidth, 200)
            Dim leftSize = If(header.LeftFontSize, 9)
            Dim rightSize = If(header.RightFontSize, 9)
            Dim rightWidth = textWidth - leftWidth - 10
            Dim leftHeight = AddLines(_headerOps, Wrap(header.LeftText, leftSize, False, leftWidth), textX, y + 2, leftWidth, leftSize, False, Color.Black, AlignmentH.Left)
            Dim rightHeight = AddLines(_headerOps, Wrap(header.RightText, rightSize, False, rightWidth), textX + leftWidth + 10, y + 2, rightWidth, rightSize, False, Color.Black, AlignmentH.Right)
            y += Math.Max(leftHeight, rightHeight)

            ' The header is as tall as its text or logo, or HeaderHeight if larger, plus 4. With a
            ' 16.25 title, 12.5 subtitle, one 11.25 side line and a 40-point logo this is 44, the
            ' rule sits at 72, and 54 is returned, so the body starts at 82.
            Dim height = Math.Max(Math.Max(y - MARGIN, logoHeight), If(header.HeaderHeight, 0)) + 4
            If Not header.HideSeparatorLine Then _headerOps.Add(LineOp(MARGIN, MARGIN + height, MARGIN + ContentWidth, MARGIN + height, Color.Black, 1))
            ' The extra 10 keeps the body clear of the separator line.
            Return height + 10
        End Function

        ''' <summary>Lays out the footer: run time on the left, footer text in the middle, page number on the right.</summary>
        Private Function LayoutFooter() As Double
            Dim footer = _report.Footer
            ' A report with no footer gets height 0, so the body runs to the bottom margin.
            If footer Is Nothing Then Return 0
            Const SIZE As Double = 7
            Dim sideWidth As Double = 120
            ' The side slots are 120 points each and the middle one takes the rest, 299.28 points
            ' on portrait A4.
            Dim middleWidth = ContentWidth - 2 * sideWidth
            Dim lines = Wrap(footer.FooterText, SIZE, False, middleWidth)
            ' At 7 points one line is 8.75, so a one-line footer is 14.75 tall unless
            ' footer.Height asks for more; an empty footer text still keeps one line's height.
            Dim height = Math.Max(Math.Max(lines.Count, 1) * LineHeight(SIZE) + 6, If(footer.Height, 0))
            ' The footer sits on the bottom margin, with a grey rule along its top and its text 4
            ' points below that rule.
            Dim top = PageHeight - MARGIN - height
            _footerOps.Add(LineOp(MARGIN, top, MARGIN + ContentWidth, top, Color.Gray))
            If footer.RunDateTime.HasValue Then
                _footerOps.Add(TextOp("Printed " & footer.RunDateTime.Value.ToString("dd MMM yyyy HH:mm"), MARGIN, top + 4, sideWidth, SIZE, False, Color.Black, AlignmentH.Left))
            End If
            AddLines(_footerOps, lines, MARGIN + sideWidth, top + 4, middleWidth, SIZE, False, Color.Black, AlignmentH.Center)
            _footerOps.Add(TextOp("Page " & PAGE_NUMBER_TOKEN & " of " & PAGE_COUNT_TOKEN, MARGIN + ContentWidth - sideWidth, top + 4, sideWidth, SIZE, False, Color.Black, AlignmentH.Right))
            ' The extra 6 keeps body content clear of the rule: with a one-line footer on portrait
            ' A4 the body ends at 793.14.
            Return height + 6
        End Function

#End Region

#Region "Sections"

        ''' <summary>
        ''' Spacers move the cursor without checking space, so _y may pass the body bottom; the next
        ''' section's EnsureSpace then starts the new page.
        ''' </summary>
        Private Sub LayoutSpacer(spacer As SpacerType)
            Select Case spacer
                Case SpacerType.None
                Case SpacerType.Single : _y += 2
                Case SpacerType.Small : _y += 5
                Case SpacerType.Space : _y += 8
                Case SpacerType.Spacer : _y += 10
                Case SpacerType.FixedAmount : _y += 12
                Case SpacerType.Taller, SpacerType.TripleSpace : _y += 15
                Case SpacerType.LargeSpacer : _y += 20
                ' The rule sits halfway in a 10-point gap and is left out once the cursor is past
                ' the body bottom, so it does not land in the footer.
                Case SpacerType.HorizontalLine, SpacerType.ItemBorder
                    _y += 5
                    If _y < _bodyBottom Then _ops.Add(LineOp(MARGIN, _y, MARGIN + ContentWidth, _y, Color.Gray))
                    _y += 5
                ' Any spacer kind not listed above gets the same 5 points as Small.
                Case Else : _y += 5
            End Select
        End Sub

        ''' <summary>Column widths: given widths as they are, the rest share what is left; all scaled down when wider than the page.</summary>
        ''' <param name="scale">The share of its asked width each column keeps.</param>
        Private Function ColumnWidths(columns As IList(Of GridColumn), Optional ByRef scale As Double = 1.0) As Double()
            ' Only a column with a positive Width counts as given; an empty column list gives an
            ' empty array and leaves scale at 1.
            Dim widths(columns.Count - 1) As Double
            If columns.Count = 0 Then Return widths
            Dim fixedTotal = columns.Where(Function(c) c.Width.HasValue AndAlso c.Width.Value > 0).Sum(Function(c) CDbl(c.Width.Value))
            Dim freeCount = columns.Where(Function(c) Not (c.Width.HasValue AndAlso c.Width.Value > 0)).Count()
            ' Columns without a given width share what is left of the content width, but never get
            ' less than 40 points. With given widths of 300 and 200 on a 539.28 page, two free
            ' columns get 40 each instead of 19.64.
            Dim freeWidth = If(freeCount > 0, Math.Max((ContentWidth - fixedTotal) / freeCount, 40), 0)
            For i = 0 To columns.Count - 1
                widths(i) = If(columns(i).Width.HasValue AndAlso columns(i).Width.Value > 0, CDbl(columns(i).Width.Value), freeWidth)
            Next
            Dim total = widths.Sum()
            ' When the total is too wide every column shrinks by the same factor, which is passed
            ' back through scale: 539.28 / 580 is about 0.93 for the example above.
            If total > ContentWidth Then
                scale = ContentWidth / total
                For i = 0 To widths.Length - 1
                    widths(i) *= scale
                Next
            End If
            Return widths
        End Function

        ''' <summary>
        ''' A grid with no columns adds nothing, not even headers or a total row.
        ''' </summary>
        Private Sub LayoutGrid(grid As GridSection)
            Dim columns = grid.Columns
            If columns.Count = 0 Then Return
            Dim scale As Double = 1.0
            Dim widths = ColumnWidths(columns, scale)
            Dim gridWidth = widths.Sum()
            ' Text of a grid scaled down to the page shrinks with it, to three fifths at most.
            Dim size = grid.FontSize * Math.Max(0.6, scale)
            ' Dark blue and black borders keep their colour; every other border type draws in
            ' grey.
            Dim lineColor = If(grid.BorderType = AbstractBorderType.ThinDarkBlue, Color.DarkBlue, If(grid.BorderType = AbstractBorderType.Black, Color.Black, Color.Gray))
            ' boxes draws cell sides and a rule over each row, rowLines a rule under each row,
            ' outer thick 1.5-point side lines and top and bottom edges, and headerLine a rule
            ' under the header. Border types not listed keep the defaults: row rules and a header
            ' rule.
            Dim boxes = False, rowLines = True, outer = False, headerLine = True
            Select Case grid.BorderType
                Case AbstractBorderType.None : rowLines = False : headerLine = False
                Case AbstractBorderType.All, AbstractBorderType.FullGrid, AbstractBorderType.Black, AbstractBorderType.ThinDarkBlue, AbstractBorderType.FlatBorder : boxes = True
                Case AbstractBorderType.Thick_Without_Row_Divider : rowLines = False : outer = True
                Case AbstractBorderType.NoInteriorVerticals : outer = True
                Case AbstractBorderType.HeadingOnly : rowLines = False
            End Select

            ' Draws one row at the cursor and moves it down. The row is as tall as its tallest
            ' wrapped cell plus padding, so at 9 points a cell of two lines makes the row 26.5
            ' points.
            Dim drawRow = Sub(texts As IList(Of String), bold As Boolean, fill As Color?, fore As Color, isHeader As Boolean, isTotal As Boolean)
                              Dim cellLines As New List(Of List(Of String))
                              Dim maxLines = 1
                              For i = 0 To columns.Count - 1
                                  Dim lines = Wrap(texts(i), size, bold, widths(i) - 2 * PAD)
                                  cellLines.Add(lines)
                                  maxLines = Math.Max(maxLines, lines.Count)
                              Next
                              Dim h = maxLines * LineHeight(size) + 2 * PAD
                              ' When a data row starts a new page, the column headers are drawn
                              ' again at its top, before the row, unless the grid hides them.
                              If Not isHeader AndAlso EnsureSpace(h) AndAlso Not grid.HideColumnHeaders Then DrawGridHeader(grid, widths, lineColor, boxes, outer, headerLine)
                              ' A header row asks for room for itself plus one more line, so
                              ' headers are not left alone at a page bottom.
                              If isHeader Then EnsureSpace(h + LineHeight(size) + 2 * PAD)
                              If fill.HasValue Then _ops.Add(FillOp(MARGIN, _y, gridWidth, h, fill.Value))
                              Dim x = MARGIN
                              For i = 0 To columns.Count - 1
                                  AddLines(_ops, cellLines(i), x + PAD, _y + PAD, widths(i) - 2 * PAD, size, bold, fore, If(isHeader AndAlso columns(i).Alignment = AlignmentH.Right, AlignmentH.Right, columns(i).Alignment))
                                  If boxes Then _ops.Add(LineOp(x, _y, x, _y + h, lineColor)) : _ops.Add(LineOp(x + widths(i), _y, x + widths(i), _y + h, lineColor))
                                  x += widths(i)
                              Next
                              If boxes OrElse isTotal Then _ops.Add(LineOp(MARGIN, _y, MARGIN + gridWidth, _y, lineColor))
                              If outer Then _ops.Add(LineOp(MARGIN, _y, MARGIN, _y + h, lineColor, 1.5)) : _ops.Add(LineOp(MARGIN + gridWidth, _y, MARGIN + gridWidth, _y + h, lineColor, 1.5))
                              If boxes OrElse rowLines OrElse (isHeader AndAlso headerLine) Then _ops.Add(LineOp(MARGIN, _y + h, MARGIN + gridWidth, _y + h, lineColor, If(isHeader, 1, 0.5)))
                              _y += h
                          End Sub
            ' Stored in a field so DrawGridHeader can draw through it; it is replaced for each
            ' grid and belongs to the grid being laid out.
            _drawRow = drawRow

            If Not grid.HideColumnHeaders Then DrawGridHeader(grid, widths, lineColor, boxes, outer, headerLine)

            Dim lastGroupKey As String = Nothing
            If grid.Data IsNot Nothing Then
                For Each row As DataRow In grid.Data.Rows
                    ' Rows marked Deleted are skipped and not drawn.
                    If row.RowState = DataRowState.Deleted Then Continue For
                    ' A group band is drawn whenever the joined group texts differ from the
                    ' previous row's, so rows of one group share a band only when they come next
                    ' to each other.
                    If grid.GroupColumns.Count > 0 Then
                        Dim groupTexts = grid.GroupColumns.Select(Function(g) g.Header & ": " & GridSection.CellText(g, row)).ToList()
                        Dim key = String.Join(vbLf, groupTexts)
                        If key <> lastGroupKey Then
                            DrawGroupBand(grid, groupTexts, size)
                            lastGroupKey = key
                        End If
                    End If
                    drawRow(columns.Select(Function(c) GridSection.CellText(c, row)).ToList(), False, Nothing, Color.Black, False, False)
                Next
            End If

            If grid.HasTotalRow Then
                Dim texts = columns.Select(Function(c) grid.SummaryCellText(c)).ToList()
                ' The first cell of the total row shows TotalText only when that column has no
                ' summary of its own.
                If columns(0).SummaryType = ColumnSummaryType.None Then texts(0) = If(grid.TotalText, "")
                ' Total rows are bold on grey, and isTotal gives them a rule along their top.
                drawRow(texts, True, HeaderGrey, Color.Black, False, True)
            End If
            ' Closes the thick outline under the last row.
            If outer Then _ops.Add(LineOp(MARGIN, _y, MARGIN + gridWidth, _y, lineColor, 1.5))
        End Sub

        Private _drawRow As Action(Of IList(Of String), Boolean, Color?, Color, Boolean, Boolean)

        Private Sub DrawGridHeader(grid As GridSection, widths As Double(), lineColor As Color, boxes As Boolean, outer As Boolean, headerLine As Boolean)
            ' Headers use the grid's BackColor with white text when it is set, otherwise grey with
            ' black text.
            Dim fill = If(grid.BackColor, HeaderGrey)
            Dim fore = If(grid.BackColor.HasValue, Color.White, Color.Black)
            If outer Then _ops.Add(LineOp(MARGIN, _y, MARGIN + widths.Sum(), _y, lineColor, 1.5))
            _drawRow(grid.Columns.Select(Function(c) c.Header).ToList(), True, fill, fore, True, False)
        End Sub

        ''' <summary>A band across the grid naming the values of its group columns.</summary>
        Private Sub DrawGroupBand(grid As GridSection, texts As IList(Of String), size As Double)
            Dim groups = grid.GroupColumns
            ' Group column widths follow the same rules as the grid's columns and are then
            ' stretched to the grid's full width, so the band spans it exactly.
            Dim widths = ColumnWidths(groups)
            Dim bandWidth = ColumnWidths(grid.Columns).Sum()
            Dim scale = If(widths.Sum() > 0, bandWidth / widths.Sum(), 1)
            Dim lineSets = texts.Select(Function(t, i) Wrap(t, size, True, widths(i) * scale - 2 * PAD)).ToList()
            Dim h = lineSets.Max(Function(l) Math.Max(l.Count, 1)) * LineHeight(size) + 2 * PAD
            ' Asking for three band heights keeps a band from ending up alone at the bottom of a
            ' page without the rows under it.
            EnsureSpace(h * 3)
            Dim x = MARGIN
            For i = 0 To groups.Count - 1
                Dim w = widths(i) * scale
                _ops.Add(FillOp(x, _y, w, h, If(groups(i).BackColor, HeaderGrey)))
                ' Band text takes the group column's ForeColor, else white on a set BackColor and
                ' black on the default grey.
                Dim fore = If(groups(i).ForeColor, If(groups(i).BackColor.HasValue, Color.White, Color.Black))
                AddLines(_ops, lineSets(i), x + PAD, _y + PAD, w - 2 * PAD, size, True, fore, AlignmentH.Left)
                x += w
            Next
            _y += h
        End Sub

        Private Sub LayoutList(list As ListSection)
            Dim columns = list.Columns
            If columns.Count = 0 Then Return
            ' Each list column is its label width plus a value width; columns without a ValueWidth
            ' share what is left, at least 60 points each.
            Dim fixedTotal = columns.Sum(Function(c) c.LabelWidth + If(c.ValueWidth, 0))
            Dim freeCount = columns.Where(Function(c) Not c.ValueWidth.HasValue).Count()
            Dim freeWidth = If(freeCount > 0, Math.Max((ContentWidth - fixedTotal) / freeCount, 60), 0)
            Dim widths = columns.Select(Function(c) CDbl(c.LabelWidth) + If(c.ValueWidth.HasValue, CDbl(c.ValueWidth.Value), freeWidth)).ToArray()
            ' If the columns are wider than the page, all of them shrink by the same factor.
            Dim scale = If(widths.Sum() > ContentWidth, ContentWidth / widths.Sum(), 1)

            ' Each column is laid out apart, then the section takes the height of the tallest.
            Dim columnOps As New List(Of DrawOp)
            Dim sectionHeight As Double = 0
            Dim x = MARGIN
            Dim headingHeight As Double = 0
            If Not String.IsNullOrEmpty(list.Heading) Then
                ' The heading spans the whole width in 10-point bold, and all columns start below
                ' it.
                headingHeight = AddLines(columnOps, Wrap(list.Heading, 10, True, ContentWidth), MARGIN, 0, ContentWidth, 10, True, Color.Black, AlignmentH.Left)
            End If
            For c = 0 To columns.Count - 1
                Dim column = columns(c)
                Dim size = If(column.FontSize, 9)
                Dim labelWidth = column.LabelWidth * scale
                Dim valueWidth = widths(c) * scale - labelWidth
                Dim y = headingHeight + column.InitialVerticalSpace
                For Each item In column.Items
                    Dim value = item.ValueText(list.Data)
                    ' An item set to HideIfEmpty takes no space when its value text is empty.
                    If item.HideIfEmpty AndAlso value = "" Then Continue For
                    Dim fore = If(item.ForeColor, Color.Black)
                    Dim h As Double
                    ' An item with no field is a bold label over the whole column width; other
                    ' items show a bold label in the label width and the value beside it.
                    If item.FieldName Is Nothing Then
                        Dim lines = Wrap(item.Label, size, True, widths(c) * scale - 2 * PAD)
                        ' Items are at least ItemHeight tall when the list sets one, plus PAD; one
                        ' 9-point line gives 13.25.
                        h = Math.Max(Math.Max(lines.Count, 1) * LineHeight(size), If(list.ItemHeight, 0)) + PAD
                        ' The fill stops 4 points short of the column's right edge, leaving a gap
                        ' between columns.
                        If item.BackColor.HasValue Then columnOps.Add(FillOp(x, y, widths(c) * scale - 4, h, item.BackColor.Value))
                        AddLines(columnOps, lines, x + PAD, y + PAD / 2, widths(c) * scale - 2 * PAD, size, True, fore, AlignmentH.Left)
                    Else
                        Dim labelLines = Wrap(item.Label, size, True, labelWidth - 2 * PAD)
                        Dim valueLines = Wrap(value, size, item.Bold, valueWidth - 2 * PAD)
                        h = Math.Max(Math.Max(Math.Max(labelLines.Count, valueLines.Count), 1) * LineHeight(size), If(list.ItemHeight, 0)) + PAD
                        If item.BackColor.HasValue Then columnOps.Add(FillOp(x, y, widths(c) * scale - 4, h, item.BackColor.Value))
                        AddLines(columnOps, labelLines, x + PAD, y + PAD / 2, labelWidth - 2 * PAD, size, True, fore, AlignmentH.Left)
                        AddLines(columnOps, valueLines, x + labelWidth + PAD, y + PAD / 2, valueWidth - 2 * PAD, size, item.Bold, fore, AlignmentH.Left)
                    End If
                    y += h
                Next
                sectionHeight = Math.Max(sectionHeight, y)
                x += widths(c) * scale
            Next
            ' The list is placed as one block, so it is never split across pages.
            EnsureSpace(sectionHeight)
            For Each op In columnOps
                ' A line op's H holds its end y, so it must be shifted along with Y.
                If op.Kind = DrawKind.Line Then op.H += _y
                op.Y += _y
                _ops.Add(op)
            Next
            _y += sectionHeight
        End Sub

        Private Sub LayoutText(section As TextSection)
            ' Defaults are 9-point text and 3 points of padding; text sits one point further in on
            ' each side.
            Dim size = If(section.FontSize, 9)
            Dim padding As Double = If(section.Padding, 3)
            Dim lines = Wrap(section.Text, size, section.Bold, ContentWidth - 2 * padding - 2)
            ' Empty text still takes one line's height, so two lines at 9 points make 28.5 and no
            ' text makes 17.25.
            Dim h = Math.Max(lines.Count, 1) * LineHeight(size) + 2 * padding
            EnsureSpace(h)
            If section.BackColor.HasValue Then _ops.Add(FillOp(MARGIN, _y, ContentWidth, h, section.BackColor.Value))
            AddLines(_ops, lines, MARGIN + padding + 1, _y + padding, ContentWidth - 2 * padding - 2, size, section.Bold, If(section.ForeColor, Color.Black), section.Alignment)
            Select Case section.BorderType
                Case AbstractBorderType.None
                ' These border types draw only a rule under the text; every other type except None
                ' draws a full box.
                Case AbstractBorderType.Bottom, AbstractBorderType.HeadingOnly, AbstractBorderType.RowOver, AbstractBorderType.PartialHorizontal
                    _ops.Add(LineOp(MARGIN, _y + h, MARGIN + ContentWidth, _y + h, Color.Black))
                Case Else
                    _ops.Add(LineOp(MARGIN, _y, MARGIN + ContentWidth, _y, Color.Black))
                    _ops.Add(LineOp(MARGIN, _y + h, MARGIN + ContentWidth, _y + h, Color.Black))
                    _ops.Add(LineOp(MARGIN, _y, MARGIN, _y + h, Color.Black))
                    _ops.Add(LineOp(MARGIN + ContentWidth, _y, MARGIN + ContentWidth, _y + h, Color.Black))
            End Select
            _y += h
        End Sub

        Private Sub LayoutFilters(filters As FilterListSection)
            Const SIZE As Double = 8
            ' Each filter is a bold 8-point caption in a 120-point slot with its value wrapped
            ' from 125 points in; the page check looks at one line only, so a long value may wrap
            ' past it.
            For Each line In filters.Lines
                EnsureSpace(LineHeight(SIZE))
                _ops.Add(TextOp(line.Key & ":", MARGIN, _y, 120, SIZE, True, Color.Black, AlignmentH.Left))
                ' The cursor moves by the height of the wrapped value, one 10-point line for a
                ' single-line filter.
                _y += AddLines(_ops, Wrap(line.Value, SIZE, False, ContentWidth - 125), MARGIN + 125, _y, ContentWidth - 125, SIZE, False, Color.Black, AlignmentH.Left)
            Next
        End Sub

#End Region

    End Class

End Namespace
