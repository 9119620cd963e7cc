' Builds the header and footer property sets shared by the reports. LocationHeader and
' StandardFooter read the configuration row from the data layer cache. They throw
' CacheItemException when the read fails or does not return exactly one row. StandardHeader and
' DeliveryHeader use only fixed values and the report images.
Imports ZALRONOR.Common.DAL
Imports System.Drawing
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting.Models

Namespace Global.ZALRONOR.Common.Reports
Module CustomCommon

    Public Property ZALRONORBlue As Color = System.Drawing.Color.FromArgb(57, 51, 90)


    ''' <summary>
    ''' The left and right header text come from the company address and contact columns of the
    ''' configuration row, with the left column fixed at width 200.
    ''' </summary>
    Public Function LocationHeader(titleText As String, Optional isLandscape As Boolean = False) As HeaderProperties
        Dim cacheItem As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
        ' The exception gets False for a failed read and True when the read succeeded but did not
        ' return exactly one row.
        If Not cacheItem.Success Then Throw New CacheItemException(cacheItem, False)
        If Not cacheItem.IsSingleRow Then Throw New CacheItemException(cacheItem, True)

        Return New HeaderProperties With {
                .Logo = RENNONOR.AdditionalReportImage,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .LeftText = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.COMPANYADDRESSDETAILS),
                .LeftFontSize = 8,
                .LeftColumnWidth = 200,
                .RightText = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.COMPANYCONTACTDETAILS),
                .RightFontSize = 8,
                .HideSeparatorLine = False,
                .LogoScaleFactor = 1,
                .LogoAlignment = ContentAlignment.MiddleRight
            }
    End Function

    ''' <summary>
    ''' Uses the main report image rather than the additional one and fixes the header height at 55;
    ''' it does no cache check.
    ''' </summary>
    Public Function StandardHeader(titleText As String) As HeaderProperties
        Return New HeaderProperties With {
                .Logo = RENNONOR.ReportImage,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .HideSeparatorLine = False,
                .LogoScaleFactor = 1,
                .LogoAlignment = ContentAlignment.MiddleRight,
                .HeaderHeight = 55
            }
    End Function


    ''' <summary>
    ''' The subtitle defaults to Nothing and uses the same 14pt size as the title.
    ''' </summary>
    Public Function DeliveryHeader(titleText As String, Optional subTitleText As String = Nothing) As HeaderProperties
        Return New HeaderProperties With {
                .Logo = RENNONOR.AdditionalReportImage,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .SubTitleText = subTitleText,
                .SubTitleFontSize = 14,
                .HideSeparatorLine = False,
                .LogoScaleFactor = 1,
                .LogoAlignment = ContentAlignment.MiddleRight
            }
    End Function

    ''' <summary>
    ''' Flags are applied in the order company, job, quote, so a later flag overrides an earlier
    ''' one: IsCompany and IsQuote together give the quote footer text. With no flag set, FooterText
    ''' is Nothing. RunDateTime is stamped at call time.
    ''' </summary>
    Public Function StandardFooter(Optional IsCompany As Boolean = False, Optional IsJob As Boolean = False, Optional IsQuote As Boolean = False, Optional landscape As Boolean = False) As FooterProperties
        Dim cache As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
        If Not cache.Success Then Throw New CacheItemException(cache, False)
        If Not cache.IsSingleRow Then Throw New CacheItemException(cache, True)

        Dim strFooterText As String = Nothing
        If IsCompany Then strFooterText = cache.Data.Rows(0).Field(Of String)(Config.Fields.COMPANYFOOTER)
        If IsJob Then strFooterText = cache.Data.Rows(0).Field(Of String)(Config.Fields.JOBFOOTERTEXT)
        If IsQuote Then strFooterText = cache.Data.Rows(0).Field(Of String)(Config.Fields.QUOTEFOOTERTEXT)

        Return New FooterProperties() With {
                .RunDateTime =  RENNONOR.SysDateTime,
                .Height = 20,
                .FooterText = strFooterText
            }
    End Function

End Module
End Namespace
