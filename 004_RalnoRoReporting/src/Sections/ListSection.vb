Imports RalnoRo.Reporting.Constants

Namespace Sections

    ''' <summary>
    ''' Label / value pairs read from the first row of the section's data, laid out in columns
    ''' side by side.
    ''' </summary>
    Public Class ListSection
        Inherits Section

        Public ReadOnly Property Heading As String
        Public ReadOnly Property ItemHeight As Integer?
        Public ReadOnly Property Columns As New List(Of ListSectionColumn)

        Public Sub New(pageType As PageTypes, data As DataTable,
                       Optional heading As String = Nothing,
                       Optional itemHeight As Integer? = Nothing,
                       Optional PrintLabels As Boolean = True,
                       Optional ShowHeading As Boolean = True)
            MyBase.New(pageType, data)
            Me.Heading = If(ShowHeading, heading, Nothing)
            Me.ItemHeight = itemHeight
        End Sub

        ''' <summary>Adds a column: a label part labelWidth wide and a value part (the rest of the page when no width).</summary>
        Public Function NewColumn(labelWidth As Integer,
                                  Optional valueWidth As Integer? = Nothing,
                                  Optional fontSize As Double? = Nothing,
                                  Optional initialVerticalSpace As Integer = 0) As ListSectionColumn
            Dim column As New ListSectionColumn(Me) With {
                    .LabelWidth = labelWidth,
                    .ValueWidth = valueWidth,
                    .FontSize = fontSize,
                    .InitialVerticalSpace = initialVerticalSpace}
            Columns.Add(column)
            Return column
        End Function

    End Class

    ''' <summary>One column of a list section.</summary>
    Public Class ListSectionColumn
        Public ReadOnly Property Section As ListSection
        Public Property LabelWidth As Integer
        Public Property ValueWidth As Integer?
        Public Property FontSize As Double?
        Public Property InitialVerticalSpace As Integer
        Public ReadOnly Property Items As New List(Of ListSectionItem)

        Friend Sub New(section As ListSection)
            Me.Section = section
        End Sub

        ''' <summary>
        ''' Adds a label with the value of fieldName (no value without a field). Colours prints
        ''' the item on BackColor in ForeColor; hideIfEmpty leaves out an item whose value is empty.
        ''' </summary>
        Public Sub AddItem(label As String,
                           Optional fieldName As String = Nothing,
                           Optional labelAlignment As AlignmentH = AlignmentH.Left,
                           Optional valueAlignment As AlignmentH = AlignmentH.Left,
                           Optional formatString As String = Nothing,
                           Optional labelFontSize As Double? = Nothing,
                           Optional valueFontSize As Double? = Nothing,
                           Optional height As Integer? = Nothing,
                           Optional italic As Boolean = False,
                           Optional bold As Boolean = False,
                           Optional Colours As Boolean = False,
                           Optional BackColor As Color? = Nothing,
                           Optional ForeColor As Color? = Nothing,
                           Optional BorderBackColor As Color? = Nothing,
                           Optional BorderForeColor As Color? = Nothing,
                           Optional underline As Boolean = False,
                           Optional multiline As Boolean = True,
                           Optional hideIfEmpty As Boolean = False)
            Items.Add(New ListSectionItem With {
                          .Label = label,
                          .FieldName = fieldName,
                          .FormatString = formatString,
                          .Bold = bold,
                          .BackColor = If(Colours, BackColor, Nothing),
                          .ForeColor = If(Colours, ForeColor, Nothing),
                          .HideIfEmpty = hideIfEmpty})
        End Sub

    End Class

    ''' <summary>One label / value pair of a list section column.</summary>
    Public Class ListSectionItem
        Public Property Label As String
        Public Property FieldName As String
        Public Property FormatString As String
        Public Property Bold As Boolean
        Public Property BackColor As Color?
        Public Property ForeColor As Color?
        Public Property HideIfEmpty As Boolean

        ''' <summary>The formatted value from the first row of data ("" without a field or a row).</summary>
        Public Function ValueText(data As DataTable) As String
            If FieldName Is Nothing OrElse data Is Nothing OrElse data.Rows.Count = 0 Then Return ""
            Return GridSection.FormatValue(data.Rows(0)(FieldName), FormatString, ColumnType.Text)
        End Function
    End Class

    ''' <summary>A block of text; &lt;br&gt; breaks lines when parseHtml is set.</summary>
    Public Class TextSection
        Inherits Section

        Public Property Text As String
        Public Property FontSize As Double?
        Public Property Alignment As AlignmentH
        Public Property BorderType As AbstractBorderType
        Public Property Bold As Boolean
        Public Property ForeColor As Color?
        Public Property BackColor As Color?
        Public Property Padding As Integer?

        Public Sub New(pageType As PageTypes)
            MyBase.New(pageType, Nothing)
        End Sub
    End Class

    ''' <summary>The report's filters, one "caption: value" line each.</summary>
    Public Class FilterListSection
        Inherits Section

        Public ReadOnly Property Lines As New List(Of KeyValuePair(Of String, String))

        Public Sub New(pageType As PageTypes)
            MyBase.New(pageType, Nothing)
        End Sub
    End Class

End Namespace
