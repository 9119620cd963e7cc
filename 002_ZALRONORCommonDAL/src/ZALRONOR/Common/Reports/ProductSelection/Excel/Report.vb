' Builds an A4 landscape grid report of product kits, showing the number, name and active flag of
' each row the product list lookup returns. The constructor runs that lookup once, using the
' search text, the active flag and the product-selection flag, and throws if the lookup fails.
' GenerateReport wraps the fetched data in a new report and adds the one grid section.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Exceptions
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.RENNONORTypes


Namespace Global.ZALRONOR.Common.Reports.ProductSelection.Excel

Public Class Report

    Implements RalnoRo.Reporting.Interfaces.IReport

    ''' <summary>
    ''' GenerateReport assigns this again on every call, and the grid helper reads it, so it holds a
    ''' report only once that call has started.
    ''' </summary>
    Private _report As RalnoRoReport

    Private ReadOnly _dBSearchText As String
    Private ReadOnly _isActive As Boolean
    Private ReadOnly _isProductSelection As Boolean

    Private ReadOnly _product_ListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(DBSearchText As String, IsActive As Boolean, IsProductSelection As Boolean)
        DocumentFileName = "Product Kits Report"
        _dBSearchText = DBSearchText
        _isActive = IsActive
        _isProductSelection = IsProductSelection

        ' The two omitted positional arguments take their declared defaults, and because the
        ' lookup runs here, a failed search shows up when the object is constructed.
        _product_ListCacheItem = Helpers.RENNONOR.DataLayer.Product_List.Get(_dBSearchText, _isActive,,, _isProductSelection)
        If Not _product_ListCacheItem.Success Then Throw New CacheItemException(_product_ListCacheItem)
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

        _report = New RalnoRoReport(PageTypes.A4_Landscape, _product_ListCacheItem.Data)


        Product_ListGrid()


        Return _report
    End Function


    Private Sub Product_ListGrid()

        Dim gridSection = New GridSection(_report.PageType, _product_ListCacheItem.Data,
                                        AbstractBorderType.NoInteriorVerticals, False, 8, False)

        ' "{0:f0}" prints the number with no decimals, so 12.0 shows as "12", and vbCrLf splits
        ' the header over two lines.
        gridSection.AddColumn(Product_List.Fields.PRODUCTNO, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Centre, "Product" & vbCrLf & "No", , , 60, , , "{0:f0}")
        gridSection.AddColumn(Product_List.Fields.PRODUCTNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Product Kit")
        gridSection.AddColumn(Product_List.Fields.ISACTIVE, ColumnType.Bool, ColumnSummaryType.None, AlignmentH.Right, "Active?", , , 60)

        _report.AddSection(gridSection, SpacerType.Space)
    End Sub


End Class

End Namespace
