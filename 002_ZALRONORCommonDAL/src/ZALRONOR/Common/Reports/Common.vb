' Supplies shared building blocks for report headers and footers. GenericHeader packs a title,
' subtitle, left and right texts and their font sizes into a header model. GenericFooter packs a
' footer text with a run timestamp. Both read their logo or time from RENNONOR at call time, so
' they should be built just before the report that uses them.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting

Imports ZALRONOR.Common.Helpers

Namespace Global.ZALRONOR.Common.Reports
    ''' <summary>
    ''' Declared Friend, so these helpers are reachable only within this assembly. The constants
    ''' below are the defaults for GenericHeader's optional parameters.
    ''' </summary>
    Friend Module Common

        ''' <summary>
        ''' Font sizes are Double to match the Double? parameters they default. Changing one changes
        ''' every header built without an explicit size.
        ''' </summary>
        Public Const TITLE_FONT_SIZE As Double = 13
        Public Const SUBTITLE_FONT_SIZE As Double = 10
        Public Const LEFT_FONT_SIZE As Double = 9
        Public Const LEFT_COLUMN_WIDTH As Integer = 200
        Public Const RIGHT_FONT_SIZE As Double = 9

        ''' <summary>
        ''' GenericHeader assigns this directly and takes no parameter for it, so callers cannot
        ''' override the logo scale per header.
        ''' </summary>
        Public Const LOGO_SCALE_FACTOR As Decimal = 1D

        ''' <summary>
        ''' Each optional size is nullable, so a caller may pass Nothing explicitly instead of the
        ''' default, and that null is handed on to the header model unchanged.
        ''' </summary>
        Friend Function GenericHeader(
                            ByVal titleText As String,
                            Optional ByVal titleFontSize As Double? = TITLE_FONT_SIZE,
                            Optional ByVal subTitleText As String = Nothing,
                            Optional ByVal subTitleFontSize As Double? = SUBTITLE_FONT_SIZE,
                            Optional ByVal leftText As String = Nothing,
                            Optional ByVal leftFontSize As Double? = LEFT_FONT_SIZE,
                            Optional ByVal leftColumnWidth As Integer? = LEFT_COLUMN_WIDTH,
                            Optional ByVal rightText As String = Nothing,
                            Optional ByVal rightFontSize As Double? = RIGHT_FONT_SIZE,
                            Optional ByVal hideSeparatorLine As Boolean = False
                        ) As Models.HeaderProperties
            ' The logo is read from RENNONOR.ReportImage on every call and is always set to
            ' LOGO_SCALE_FACTOR.
            Return New RalnoRo.Reporting.Models.HeaderProperties With
                        {
                            .Logo = RENNONOR.ReportImage,
                            .TitleText = titleText,
                            .TitleFontSize = titleFontSize,
                            .SubTitleText = subTitleText,
                            .SubTitleFontSize = subTitleFontSize,
                            .LeftText = leftText,
                            .LeftFontSize = leftFontSize,
                            .LeftColumnWidth = leftColumnWidth,
                            .RightText = rightText,
                            .RightFontSize = rightFontSize,
                            .HideSeparatorLine = hideSeparatorLine,
                            .LogoScaleFactor = LOGO_SCALE_FACTOR
                        }
        End Function

        ''' <summary>
        ''' Public, unlike GenericHeader, although the enclosing module is Friend, so it is still
        ''' reachable only within this assembly.
        ''' </summary>
        Public Function GenericFooter(
                            Optional ByVal footerText As String = Nothing
                        ) As Models.FooterProperties
            ' RunDateTime is taken from RENNONOR.SysDateTime when this footer object is built, so each
            ' call stamps its own time.
            Return New RalnoRo.Reporting.Models.FooterProperties With
                        {
                            .RunDateTime = RENNONOR.SysDateTime,
                            .FooterText = footerText
                        }
        End Function

    End Module
End Namespace
