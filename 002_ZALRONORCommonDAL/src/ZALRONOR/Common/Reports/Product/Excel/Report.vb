' Builds a landscape A4 products grid with product number, name, code, type, description and
' consumable and active flags. The constructor fetches the product rows matching the type,
' supplier, search text and flag filters once, and throws if the fetch did not succeed.
' GenerateReport creates a fresh report over those rows and adds only the grid, with no header,
' footer or filter sections. The grid builder writes to _report, so it must run after
' GenerateReport has set it.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Global.ZALRONOR.Common.Reports.Product.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Variables"

        ''' <summary>
        ''' Nothing until GenerateReport runs, and Product_ListGrid depends on it.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _supplierID As Integer?
        ''' <summary>
        ''' Unlike the nullable IDs, the three flags are plain Booleans, so the data layer always
        ''' receives a definite True or False for them.
        ''' </summary>
        Private ReadOnly _isConsumable As Boolean
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _isNotProductSelection As Boolean
        Private ReadOnly _product_ListCacheItem As DAL.Framework.CacheItem

#End Region

#Region "Construction"

        Public Sub New(ProductTypeID As Integer?, SupplierID As Integer?, IsConsumable As Boolean, DBSearchText As String, IsActive As Boolean, IsNotProductSelection As Boolean)

            _productTypeID = ProductTypeID
            _supplierID = SupplierID
            _isConsumable = IsConsumable
            _dBSearchText = DBSearchText
            _isActive = IsActive
            _isNotProductSelection = IsNotProductSelection

            ' The argument order differs from the constructor's: search text and the three flags
            ' come first, a literal False fifth, then the product type and supplier IDs last.
            _product_ListCacheItem = Helpers.RENNONOR.DataLayer.Product_List.Get(_dBSearchText, _isActive, _isConsumable, _isNotProductSelection, False, _productTypeID, _supplierID)

            ' Throwing keeps a failed fetch from ever reaching GenerateReport.
            If Not _product_ListCacheItem.Success Then
                Throw New Structures.CacheItemException(_product_ListCacheItem, False)
            End If

        End Sub

#End Region

#Region "Public Properties"

        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' A new report on each call, so repeated calls do not stack grids.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _product_ListCacheItem.Data)

            Product_ListGrid()

            Return _report

        End Function

        ''' <summary>
        ''' A fixed name, so none of the filter values appear in it.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Products Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Private Functions"

        Private Sub Product_ListGrid()

            ' FullGrid borders are used here rather than the partial horizontal borders of the
            ' cost reports, and no column below is summed.
            Dim grid As New GridSection(_report.PageType, _product_ListCacheItem.Data, AbstractBorderType.FullGrid, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

            ' "{0:f0}" shows the product number without decimals or group separators, so 1234
            ' prints as "1234". vbCrLf puts the header on two lines.
            grid.AddColumn(Product_List.Fields.PRODUCTNO, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Product" & vbCrLf & "No", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(Product_List.Fields.PRODUCTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Name", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(Product_List.Fields.PRODUCTCODE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Supplier Code", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(Product_List.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Type", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(Product_List.Fields.NOTES, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Description", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            ' The two Boolean columns are centred in a fixed width of 60.
            grid.AddColumn(Product_List.Fields.ISCONSUMABLE, ColumnType.[Boolean], ColumnSummaryType.None, AlignmentH.Center, "Cons?", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
            grid.AddColumn(Product_List.Fields.ISACTIVE, ColumnType.[Boolean], ColumnSummaryType.None, AlignmentH.Center, "Active?", "", Nothing, 60, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

            _report.AddSection(grid, SpacerType.Small)

        End Sub

#End Region

    End Class

End Namespace
