Imports RalnoRo.Reporting.Constants

Namespace Sections

    ''' <summary>A table of the section's data: one row a data row, one column a field, with an optional total row.</summary>
    Public Class GridSection
        Inherits Section

        Public ReadOnly Property BorderType As AbstractBorderType
        Public ReadOnly Property FontSize As Double
        Public ReadOnly Property HideColumnHeaders As Boolean
        Public ReadOnly Property TotalText As String
        Public ReadOnly Property BackColor As Color?
        ''' <summary>
        ''' Columns fills in call order from AddColumn and AddBlankColumn. HasTotalRow, ColumnSum
        ''' and SummaryCellText read columns from it. Group columns are kept apart in GroupColumns.
        ''' </summary>
        Public ReadOnly Property Columns As New List(Of GridColumn)
        Public ReadOnly Property GroupColumns As New List(Of GridColumn)

        ''' <summary>
        ''' The reports call this with three sets of argument names; each name the reports use
        ''' is a parameter here. Arguments this renderer has no use for are accepted and ignored.
        ''' </summary>
        Public Sub New(pageType As PageTypes, data As DataTable,
                       Optional borderType As AbstractBorderType = AbstractBorderType.All,
                       Optional addColumnHeadingSpace As Boolean = False,
                       Optional borderMarging As Integer = 8,
                       Optional isPrintDefaultNoConfigMessage As Boolean = False,
                       Optional vPos As Object = Nothing,
                       Optional SummaryRow As Boolean = False,
                       Optional SummaryColumn As Boolean = False,
                       Optional SummaryString As String = "Total",
                       Optional summaryPos As Object = Nothing,
                       Optional BackcolorAlt As Color? = Nothing,
                       Optional BackColor As Color? = Nothing,
                       Optional Flex As Boolean = False,
                       Optional FontName As String = Nothing,
                       Optional DoNotPrintEmptyRecord As Boolean = False,
                       Optional IsSortable As Boolean = False,
                       Optional isPaged As Boolean = False,
                       Optional ShowHeading As Boolean = True,
                       Optional columnTotalFooter As String = Nothing,
                       Optional countHeader As Boolean = False,
                       Optional headerFontSize As Integer? = Nothing,
                       Optional hideColumnHeaders As Boolean = False,
                       Optional rowStripeShading As Object = Nothing,
                       Optional showGridLines As Boolean = False,
                       Optional showGridHeaders As Boolean = False,
                       Optional totalTextHeader As String = Nothing,
                       Optional totalRowHeight As Integer? = Nothing,
                       Optional totalRowShadingColour As Color? = Nothing)
            ' Data may be Nothing. ColumnSum then returns Nothing instead of reading rows.
            MyBase.New(pageType, data)
            Me.BorderType = borderType
            ' Font size comes from headerFontSize when given, otherwise from borderMarging when it
            ' is above zero, otherwise 8. For example, Nothing and 10 give 10, and Nothing and 0
            ' give 8.
            Me.FontSize = If(headerFontSize, If(borderMarging > 0, borderMarging, 8))
            Me.HideColumnHeaders = hideColumnHeaders
            ' The total text comes from the first of columnTotalFooter and totalTextHeader that is
            ' not Nothing, otherwise from SummaryString. With none passed, it is "Total".
            Me.TotalText = If(columnTotalFooter, If(totalTextHeader, SummaryString))
            ' In VB names ignore case, so the unqualified BackColor here is the parameter, which
            ' shadows the property of the same name. Me. picks the property.
            Me.BackColor = BackColor
        End Sub

        ''' <summary>
        ''' Adds a column bound to a field. Positional callers pass the first 21 arguments; the
        ''' named forms the reports use (header/headerText/heading, width/defaultWidth/columnWidth,
        ''' dataFormat/format/dataFormatString/columnFormatString, alignmentH/alignment) are the
        ''' later parameters, and the first one given wins.
        ''' </summary>
        Public Sub AddColumn(fieldName As String,
                             Optional columntype As ColumnType = ColumnType.Text,
                             Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                             Optional alignmentH As AlignmentH = AlignmentH.Left,
                             Optional columnHeader As String = Nothing,
                             Optional columnFormat As String = "",
                             Optional link As Object = Nothing,
                             Optional width As Integer? = Nothing,
                             Optional backColorAlt As Color? = Nothing,
                             Optional backColor As Color? = Nothing,
                             Optional dataFormat As String = Nothing,
                             Optional IsReportParameters As Boolean = False,
                             Optional IsSortable As Boolean = False,
                             Optional IsMultiline As Boolean = False,
                             Optional headerBackColor As Object = Nothing,
                             Optional headerForeColor As Object = Nothing,
                             Optional fontColor As Object = Nothing,
                             Optional fontName As Object = Nothing,
                             Optional fontSize As Object = Nothing,
                             Optional isBold As Boolean = False,
                             Optional isHidden As Boolean = False,
                             Optional header As String = Nothing,
                             Optional headerText As String = Nothing,
                             Optional heading As String = Nothing,
                             Optional summaryText As String = Nothing,
                             Optional defaultWidth As Integer? = Nothing,
                             Optional columnWidth As Integer? = Nothing,
                             Optional format As String = Nothing,
                             Optional dataFormatString As String = Nothing,
                             Optional columnFormatString As String = Nothing,
                             Optional alignment As AlignmentH? = Nothing,
                             Optional footerButton As Boolean = False)
            ' Each setting takes the first value that is not Nothing. Alignment prefers alignment
            ' over alignmentH. The header falls back to fieldName, so header:="Qty" alone gives
            ' "Qty" and no header gives the field name. Width may end as Nothing when none of its
            ' three names is given. Format may end as Nothing, which FormatValue treats as no
            ' format.
            Columns.Add(New GridColumn With {
                            .FieldName = fieldName,
                            .ColumnType = columntype,
                            .SummaryType = summaryType,
                            .Alignment = If(alignment, alignmentH),
                            .Header = If(columnHeader, If(header, If(headerText, If(heading, fieldName)))),
                            .SummaryText = summaryText,
                            .Width = If(width, If(defaultWidth, columnWidth)),
                            .Format = If(dataFormat, If(format, If(dataFormatString, columnFormatString))),
                            .BackColor = backColor})
        End Sub

        ''' <summary>Adds an empty column with a heading, to be filled in by hand on the printout.</summary>
        Public Sub AddBlankColumn(width As Integer, header As String)
            ' FieldName stays Nothing. CellText therefore gives "" for every row, and ColumnSum
            ' gives Nothing for this column.
            Columns.Add(New GridColumn With {.Header = header, .Width = width})
        End Sub

        ''' <summary>
        ''' Adds a group column: rows with the same group values print under one band that shows
        ''' each group column's header and value.
        ''' </summary>
        Public Sub AddGroupColumn(fieldName As String,
                                  Optional columnType As ColumnType = ColumnType.Text,
                                  Optional header As String = Nothing,
                                  Optional width As Integer? = Nothing,
                                  Optional backgroundColor As Color? = Nothing,
                                  Optional fontColor As Color? = Nothing,
                                  Optional format As String = Nothing)
            ' The header falls back to the field name. Width, colours and format stay Nothing
            ' unless given.
            GroupColumns.Add(New GridColumn With {
                                 .FieldName = fieldName,
                                 .ColumnType = columnType,
                                 .Header = If(header, fieldName),
                                 .Width = width,
                                 .BackColor = backgroundColor,
                                 .ForeColor = fontColor,
                                 .Format = format})
        End Sub

        ''' <summary>Text of a column's cell in a row: formatted with the column's format, Yes/No for a yes/no column.</summary>
        Public Shared Function CellText(column As GridColumn, row As DataRow) As String
            ' A blank column or a missing row yields "" without touching the table. A field name
            ' that is not a column of the row's table makes the DataRow indexer throw.
            If column.FieldName Is Nothing OrElse row Is Nothing Then Return ""
            Return FormatValue(row(column.FieldName), column.Format, column.ColumnType)
        End Function

        Friend Shared Function FormatValue(value As Object, format As String, type As ColumnType) As String
            ' Nothing and DBNull both print as "". This is also how an absent sum from ColumnSum
            ' prints.
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            ' Yes/No applies only when the value really is a Boolean. In a Bool column, an Integer
            ' 1 falls through and prints as "1".
            If type = ColumnType.Bool AndAlso TypeOf value Is Boolean Then Return If(CBool(value), "Yes", "No")
            ' The format is a composite format string, such as "{0:N2}", applied with the current
            ' culture. A format with no placeholder prints only its own text and not the value.
            If Not String.IsNullOrEmpty(format) Then Return String.Format(format, value)
            Return value.ToString()
        End Function

        ''' <summary>Sum of a column over the section's rows, Nothing for a column without a Sum summary.</summary>
        Public Function ColumnSum(column As GridColumn) As Decimal?
            ' The result is Nothing, not 0, for a non-Sum column, a column without a field, or a
            ' section without data. A table with no rows gives 0.
            If column.SummaryType <> ColumnSummaryType.Sum OrElse column.FieldName Is Nothing OrElse Data Is Nothing Then Return Nothing
            Dim total As Decimal = 0D
            For Each row As DataRow In Data.Rows
                ' Reading a deleted row's current value throws, so deleted rows are left out of
                ' the total.
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim value = row(column.FieldName)
                ' DBNull cells add nothing. Other values go through Convert.ToDecimal, which
                ' throws on text that is not a number. For example, rows 2, DBNull and 3.5 total
                ' 5.5.
                If Not IsDBNull(value) AndAlso value IsNot Nothing Then total += Convert.ToDecimal(value)
            Next
            Return total
        End Function

        ''' <summary>Text of the total row under a column ("" where it has none).</summary>
        Public Function SummaryCellText(column As GridColumn) As String
            ' Only Sum and Text summaries put anything in the total row. Every other summary type
            ' leaves the cell empty.
            Select Case column.SummaryType
                Case ColumnSummaryType.Sum
                    ' The sum is formatted with the column's own format, as a number, so the
                    ' Yes/No rule never applies. For example, 5.5 with "{0:N2}" gives "5.50". A
                    ' Nothing sum gives "".
                    Return FormatValue(ColumnSum(column), column.Format, ColumnType.Number)
                Case ColumnSummaryType.Text
                    Return If(column.SummaryText, "")
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>True when any column has a Sum summary, so the grid prints a total row.</summary>
        Public ReadOnly Property HasTotalRow As Boolean
            Get
                ' A Text summary alone does not make a total row. A grid with no columns has none
                ' either.
                Return Columns.Any(Function(c) c.SummaryType = ColumnSummaryType.Sum)
            End Get
        End Property

    End Class

    ''' <summary>One column of a grid section.</summary>
    Public Class GridColumn
        ''' <summary>
        ''' FieldName is Nothing for a blank column, which makes CellText and ColumnSum skip the
        ''' table.
        ''' </summary>
        Public Property FieldName As String
        Public Property ColumnType As ColumnType
        Public Property SummaryType As ColumnSummaryType
        Public Property Alignment As AlignmentH
        Public Property Header As String
        Public Property SummaryText As String
        ''' <summary>
        ''' Width is Nothing when the caller gave none.
        ''' </summary>
        Public Property Width As Integer?
        ''' <summary>
        ''' Format is a composite format string for String.Format, or Nothing for plain ToString.
        ''' </summary>
        Public Property Format As String
        Public Property BackColor As Color?
        ''' <summary>
        ''' ForeColor is set only for group columns, from AddGroupColumn's fontColor.
        ''' </summary>
        Public Property ForeColor As Color?
    End Class

End Namespace
