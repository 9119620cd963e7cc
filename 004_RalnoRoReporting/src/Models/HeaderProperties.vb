Namespace Models

    ''' <summary>What the page header of a report prints: logo, title, subtitle and two text columns.</summary>
    Public Class HeaderProperties
        Public Property Logo As Image
        Public Property LogoScaleFactor As Decimal = 1D
        Public Property LogoAlignment As ContentAlignment = ContentAlignment.MiddleRight
        Public Property TitleText As String
        Public Property TitleFontSize As Double?
        Public Property SubTitleText As String
        Public Property SubTitleFontSize As Double?
        Public Property LeftText As String
        Public Property LeftFontSize As Double?
        Public Property LeftColumnWidth As Integer?
        Public Property RightText As String
        Public Property RightFontSize As Double?
        Public Property HideSeparatorLine As Boolean
        Public Property HeaderHeight As Integer?
    End Class

    ''' <summary>What the page footer prints: the run time, the footer text and the page number.</summary>
    Public Class FooterProperties
        Public Property RunDateTime As Date?
        Public Property FooterText As String
        Public Property Height As Integer?
    End Class

End Namespace
