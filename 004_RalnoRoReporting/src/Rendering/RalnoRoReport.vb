Imports System.Text.RegularExpressions
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Sections

Namespace Rendering

    ''' <summary>
    ''' A report document: page type, header and footer, and the body sections in the order they
    ''' were added, each followed by its spacer. It is written out as PDF, as an Excel workbook,
    ''' or printed.
    ''' </summary>
    Partial Public Class RalnoRoReport

        Public ReadOnly Property PageType As PageTypes
        Public ReadOnly Property Data As DataTable
        Public ReadOnly Property Header As HeaderProperties
        Public ReadOnly Property Footer As FooterProperties
        Public ReadOnly Property Sections As New List(Of KeyValuePair(Of Section, SpacerType))

        Public Sub New(pageType As PageTypes, Optional data As DataTable = Nothing)
            Me.PageType = pageType
            Me.Data = data
        End Sub

        Public Sub AddHeaderSection(header As HeaderProperties)
            _Header = header
        End Sub

        Public Sub AddFooterSection(footer As FooterProperties)
            _Footer = footer
        End Sub

        Public Sub AddSection(section As Section, Optional spacer As SpacerType = SpacerType.Small)
            Sections.Add(New KeyValuePair(Of Section, SpacerType)(section, spacer))
        End Sub

        ''' <summary>
        ''' Adds a block of text. With parseHtml, white space runs count as one space and
        ''' &lt;br&gt; breaks the line, as in HTML.
        ''' </summary>
        Public Sub AddTextSection(text As String,
                                  Optional fontSize As Double? = Nothing,
                                  Optional alignmentH As AlignmentH = AlignmentH.Left,
                                  Optional borderType As AbstractBorderType = AbstractBorderType.None,
                                  Optional bold As Boolean = False,
                                  Optional italic As Boolean = False,
                                  Optional underline As Boolean = False,
                                  Optional foreColor As Color? = Nothing,
                                  Optional backColor As Color? = Nothing,
                                  Optional parseHtml As Boolean = False,
                                  Optional height As Integer? = Nothing,
                                  Optional width As Integer? = Nothing,
                                  Optional padding As Integer? = Nothing,
                                  Optional fontName As String = Nothing,
                                  Optional spacer As SpacerType = SpacerType.Small)
            If parseHtml AndAlso text IsNot Nothing Then
                text = Regex.Replace(text, "\s+", " ")
                text = Regex.Replace(text, "\s*<br\s*/?>\s*", vbLf, RegexOptions.IgnoreCase)
            End If
            AddSection(New TextSection(PageType) With {
                           .Text = text,
                           .FontSize = fontSize,
                           .Alignment = alignmentH,
                           .BorderType = borderType,
                           .Bold = bold,
                           .ForeColor = foreColor,
                           .BackColor = backColor,
                           .Padding = padding}, spacer)
        End Sub

        ''' <summary>
        ''' Lists a filter as "caption: text", text being displayText or else the value itself.
        ''' An unset filter (Nothing or "") is left out unless showWhenEmpty, then it reads "All".
        ''' </summary>
        Public Sub AddFilterListSection(caption As String, value As Object, displayText As String, Optional showWhenEmpty As Boolean = False)
            Dim isEmpty = value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso CStr(value) = "")
            If isEmpty Then
                If showWhenEmpty Then AddFilterLine(caption, "All")
            Else
                AddFilterLine(caption, If(displayText, value.ToString()))
            End If
        End Sub

        ''' <summary>Lists a yes/no filter as "caption: Yes"; a False one only when showWhenFalse.</summary>
        Public Sub AddFilterListSection(caption As String, value As Boolean, showWhenFalse As Boolean)
            If value OrElse showWhenFalse Then AddFilterLine(caption, If(value, "Yes", "No"))
        End Sub

        ''' <summary>Lists a date filter as "caption: 01 Jan 2024"; an unset one only when showWhenEmpty, as "All".</summary>
        Public Sub AddFilterListSection(caption As String, value As Date?, showWhenEmpty As Boolean)
            If value.HasValue Then
                AddFilterLine(caption, value.Value.ToString("dd MMM yyyy"))
            ElseIf showWhenEmpty Then
                AddFilterLine(caption, "All")
            End If
        End Sub

        ''' <summary>Filter lines go into one filter section, placed where the first filter was added.</summary>
        Private Sub AddFilterLine(caption As String, text As String)
            Dim filters = Sections.Select(Function(s) s.Key).OfType(Of FilterListSection)().FirstOrDefault()
            If filters Is Nothing Then
                filters = New FilterListSection(PageType)
                AddSection(filters, SpacerType.Small)
            End If
            filters.Lines.Add(New KeyValuePair(Of String, String)(caption, text))
        End Sub

    End Class

End Namespace
