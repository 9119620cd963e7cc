' Builds a landscape A4 grid of supplier products and their batch prices from a data set fetched
' once, when the object is constructed. The constructor keeps the filters, runs the lookup and
' throws a CacheItemException when the lookup does not report success, so any instance that exists
' holds successful data. GenerateReport then creates the report over that data and calls
' SupplierProductGrid. SupplierProductGrid reads the report's page type and adds its section to
' the report, so it has to run after the report is created.
Imports ZALRONOR.Common.DAL
Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering

Namespace Global.ZALRONOR.Common.Reports.SupplierPrice.Excel
    Public Class Report
        Implements Reporting.Interfaces.IReport

#Region " Declarations "

        ''' <summary>
        ''' Assigned only in GenerateReport, and SupplierProductGrid dereferences it, so the grid
        ''' method must not be called before a report exists.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _supplierID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _isProductActive As Boolean
        ''' <summary>
        ''' Holds the one lookup result; both the report and its grid are bound to its Data, and it
        ''' is never re-fetched.
        ''' </summary>
        Private ReadOnly _supplierProductCacheItem As DAL.Framework.CacheItem

#End Region
#Region " Properties "

        Public ReadOnly Property DocumentFileName As String = "Supplier Prices Report" Implements Reporting.Interfaces.IReport.DocumentFileName

#End Region
#Region " Constructors "

        Public Sub New(SupplierID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, DBSearchText As String, IsActive As Boolean, IsProductActive As Boolean)
            _supplierID = SupplierID
            _productTypeID = ProductTypeID
            _productID = ProductID

            _dBSearchText = DBSearchText
            _isActive = IsActive
            _isProductActive = IsProductActive

            ' Here we fail the report early if the cache item did not succeed
            _supplierProductCacheItem = Helpers.RENNONOR.DataLayer.SupplierProduct.[Get](_dBSearchText, _isActive, _isProductActive, _productID, _productTypeID, _supplierID)
            ' A failed lookup surfaces here at construction instead of later, when GenerateReport
            ' would otherwise build a report over failed data.
            If Not _supplierProductCacheItem.Success Then
                Throw New ZALRONOR.Common.Structures.CacheItemException(_supplierProductCacheItem)
            End If
        End Sub

#End Region
#Region " Public Methods "

        Public Function GenerateReport() As RalnoRoReport Implements Reporting.Interfaces.IReport.GenerateReport
            ' Each call builds a new report over the same already-fetched data and replaces any
            ' earlier one held in _report.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _supplierProductCacheItem.Data)

            ' Place grid on report
            SupplierProductGrid()

            Return _report
        End Function

        Private Sub SupplierProductGrid()
            ' The grid uses the same data as the report and takes its page size from _report, so
            ' both share A4 landscape.
            Dim gridSection As New Reporting.Sections.GridSection(_report.PageType, _supplierProductCacheItem.Data, Reporting.Constants.AbstractBorderType.Thick_Without_Row_Divider, False, 8)

            ' Columns appear in the order they are added; the text columns pass no width.
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.SUPPLIERNAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Supplier")
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.PRODUCTTYPENAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Product Type")
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.PRODUCTNAME, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Product")
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.PRODUCTCODE, Reporting.Constants.ColumnType.Text, , Reporting.Constants.AlignmentH.Left, "Supplier Code")
            ' n0 shows whole numbers with group separators, so 1234.4 is shown as "1,234".
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.BATCHSIZE, Reporting.Constants.ColumnType.Number, , Reporting.Constants.AlignmentH.Right, "Batch Size", , , 60, , , "{0:n0}")
            ' c2 formats the value as currency in the current culture with two decimal places.
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.BATCHPRICE, Reporting.Constants.ColumnType.Number, , Reporting.Constants.AlignmentH.Right, "Batch Price", , , 90, , , "{0:c2}")
            ' vbCrLf splits the header over two lines so it can fit the narrow 60 width.
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.ISCURRENT, Reporting.Constants.ColumnType.Boolean, , Reporting.Constants.AlignmentH.Center, "Preferred" & vbCrLf & "Supplier?", columnWidth:=60)
            gridSection.AddColumn(DAL.Silos.SupplierProduct.Fields.ISACTIVE, Reporting.Constants.ColumnType.Boolean, , Reporting.Constants.AlignmentH.Center, "Active?", columnWidth:=60)

            ' The grid is added only after all its columns are defined.
            _report.AddSection(gridSection, Reporting.Constants.SpacerType.Taller)
        End Sub

#End Region

    End Class
End Namespace
