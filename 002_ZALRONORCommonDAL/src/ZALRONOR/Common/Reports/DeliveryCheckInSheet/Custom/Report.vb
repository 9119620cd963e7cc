' Builds a landscape delivery check-in sheet for a single supplier, listing that supplier's
' purchase order lines. The constructor loads and validates the supplier row and the filtered
' order lines up front, so a data failure throws before any rendering starts. GenerateReport then
' creates a new report, adds the header and footer, and adds one grid section per purchase order.
' The helper subs rely on _report having just been assigned by GenerateReport.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.Exceptions
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports ZALRONOR.Common.Helpers.GeneralHelpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports DAL = ZALRONOR.Common.DAL

Namespace Global.ZALRONOR.Common.Reports.DeliveryCheckInSheet.Custom
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Reassigned on each GenerateReport call, so every call yields a new report object rather
        ''' than adding to an earlier one.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _purchaseOrderLine_ListCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _supplierCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(supplierID As Integer?, purchaseOrderNo As Integer?, deliveryFromDate As Date?, deliveryToDate As Date?)

            ' The checks below let HeaderFooterSection read Rows(0) without further guards; zero
            ' or several matching rows throw here.
            _supplierCacheItem = DataLayer.Supplier.Get(supplierID)
            If Not _supplierCacheItem.Success Then Throw New CacheItemException(_supplierCacheItem)
            If Not _supplierCacheItem.IsSingleRow Then Throw New CacheItemException(_supplierCacheItem, True)

            ' PurchaseOrderID is passed as Nothing, so lines are selected by supplier, order
            ' number and delivery date range, restricted to check-in lines.
            _purchaseOrderLine_ListCacheItem = DataLayer.PurchaseOrderLine_List.Get(
                    DeliveryFromDate:=deliveryFromDate,
                    DeliveryToDate:=deliveryToDate,
                    IsDeliveryCheckIn:=True,
                    PurchaseOrderID:=Nothing,
                    PurchaseOrderNo:=purchaseOrderNo,
                    SupplierID:=supplierID)
            If Not _purchaseOrderLine_ListCacheItem.Success Then Throw New CacheItemException(_purchaseOrderLine_ListCacheItem)

            _reportTitle = "Delivery Check-In Sheet"
            ' The download name is the same as the title.
            _DocumentFileName = _reportTitle

        End Sub

        ''' <summary>
        ''' The order matters: _report must exist before either helper adds sections to it.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape)
            HeaderFooterSection()
            PurchaseOrderLineGrid()
            Return _report
        End Function

        Private Sub HeaderFooterSection()
            ' Header / Footer
            _report.AddHeaderSection(CustomCommon.DeliveryHeader(_reportTitle, _supplierCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Supplier.Fields.SUPPLIERNAME)))
            _report.AddFooterSection(CustomCommon.StandardFooter(False, False, False, False))
        End Sub
        Private Sub PurchaseOrderLineGrid()
            ' PurchaseOrderLine Grid
            If _purchaseOrderLine_ListCacheItem.IsEmpty Then Return
            ' Grouping happens here rather than in one grid. For example, lines with
            ' PURCHASEORDERID 7, 7 and 9 give two sections: two rows for 7 and one row for 9.
            Dim distinctPurchaseOrderIDs As List(Of Integer?) = DistinctValues(Of Integer?)(_purchaseOrderLine_ListCacheItem.Data, DAL.Silos.PurchaseOrderLine_List.Fields.PURCHASEORDERID)
            ' Each ID from the Integer? list is converted to Integer here.
            For Each purchaseOrderID As Integer In distinctPurchaseOrderIDs
                Dim purchaseOrderLine_ListFiltered As DataTable = Filter(_purchaseOrderLine_ListCacheItem.Data, DAL.Silos.PurchaseOrderLine_List.Fields.PURCHASEORDERID, purchaseOrderID)
                ' Each section gets its own copy of the rows, filtered to one order, so the group
                ' columns below repeat that order's details.
                Dim gridSection As New GridSection(_report.PageType, purchaseOrderLine_ListFiltered)
                With gridSection
                    .AddGroupColumn(DAL.Silos.PurchaseOrderLine_List.Fields.PURCHASEORDERNO, RalnoRo.Reporting.Constants.ColumnType.[String], header:="PO No", width:=150, backgroundColor:=CustomCommon.ZALRONORBlue, fontColor:=Nothing)
                    .AddGroupColumn(DAL.Silos.PurchaseOrderLine_List.Fields.SUPPLIERNAME, RalnoRo.Reporting.Constants.ColumnType.[String], header:="Supplier", width:=Nothing, backgroundColor:=CustomCommon.ZALRONORBlue, fontColor:=Nothing)

                    ' "{0:d}" shows the date only, without the time.
                    .AddGroupColumn(DAL.Silos.PurchaseOrderLine_List.Fields.ORDERDATETIME, RalnoRo.Reporting.Constants.ColumnType.[String], header:="Order Date", width:=210, backgroundColor:=CustomCommon.ZALRONORBlue, fontColor:=Nothing, format:="{0:d}")
                    .AddGroupColumn(DAL.Silos.PurchaseOrderLine_List.Fields.SCHEDULEDDELIVERYDATETIME, RalnoRo.Reporting.Constants.ColumnType.[String], header:="Scheduled Delivery Date", width:=300, backgroundColor:=CustomCommon.ZALRONORBlue, fontColor:=Nothing, format:="{0:d}")

                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.PURCHASEORDERLINENOTEXT, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="PO Line", summaryText:="", width:=60)
                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.PRODUCTTYPENAME, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="Product Type", summaryText:="", width:=160)
                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.PRODUCTNAME, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="Product", summaryText:="", width:=160)
                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.PRODUCTOPTIONNAME, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="Option", summaryText:="", width:=160)
                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.DELIVERYDEFAULTSTOCKLOCATIONNAME, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="Default Stock Location", summaryText:="", width:=170)
                    ' For example, 1234.5 renders as "1,234.5", 12 as "12" and 0 as "0". Empty
                    ' summary text leaves the summary cell blank.
                    .AddColumn(DAL.Silos.PurchaseOrderLine_List.Fields.OUTSTANDINGQTY, RalnoRo.Reporting.Constants.ColumnType.[String], summaryType:=ColumnSummaryType.Text, header:="Outstanding Qty", summaryText:="", width:=80, format:="{0:###,0.##}")

                    ' These columns have no data field, so their cells print empty under the given
                    ' headers for the check-in values.
                    .AddBlankColumn(60, "Received Item Qty")
                    .AddBlankColumn(150, "Actual Stock Location")

                End With
                ' Sections are added in order of first appearance in the distinct-ID list.
                _report.AddSection(gridSection)
            Next
        End Sub

    End Class
End Namespace
