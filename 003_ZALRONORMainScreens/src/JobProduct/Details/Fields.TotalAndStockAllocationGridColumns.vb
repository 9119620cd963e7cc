Namespace JobProduct.Details
Partial Public Class Fields
    Partial Friend Structure JobProduct_TotalGrid_Columns
        ''' <summary>
        ''' Each member is a Shared auto-implemented property, so this structure carries no
        ''' per-instance data and is used only through its type name. Every property stays Nothing
        ''' until some code assigns a GridColumn to it, so no reader can rely on a value before that
        ''' assignment has run. Because the storage is Shared, one assignment is visible to all code
        ''' in the application, and if more than one grid assigns these properties, the most recent
        ''' assignment replaces the earlier one.
        ''' </summary>
        Public Shared Property IsCurrent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsInStock As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsOnOrder As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsPurchaseReq As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' JobID, ProductTypeID, RowNo and TrafficLightID are also declared in the nested Child
        ''' structure. The two sets are separate Shared properties, reached as
        ''' JobProduct_TotalGrid_Columns.JobID and JobProduct_TotalGrid_Columns.Child.JobID, so
        ''' assigning one leaves the other unchanged.
        ''' </summary>
        Public Shared Property JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RowNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PostSeparator40959 is typed as a GridColumn exactly like its neighbours, so nothing in
        ''' its declaration sets it apart from the data columns except its name.
        ''' </summary>
        Public Shared Property PostSeparator40959 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property BOMQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TotalCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PostSeparator41732 is held and assigned the same way as the columns around it.
        ''' </summary>
        Public Shared Property PostSeparator41732 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property UsedQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AllocatedCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RequiredQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RequiredCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PreSeparator41135 is, like the PostSeparator properties, an ordinary GridColumn property
        ''' with no separate type or default value.
        ''' </summary>
        Public Shared Property PreSeparator41135 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PendingQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AvailableQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ViewStock_TotalButton is declared with the same GridColumn type as the value columns, so
        ''' the structure draws no type distinction between button columns and data columns.
        ''' </summary>
        Public Shared Property ViewStock_TotalButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Child is declared Public, but because it sits inside a Friend structure it can be
        ''' reached only from within the same assembly. Its Shared properties are independent of the
        ''' outer structure's properties, even where the names match.
        ''' </summary>
        Public Structure Child
            Public Shared Property IsNotPickToProduction As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsPickToProduction As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionListID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionListItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property RowNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionListNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionListTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductionListStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActualItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' EditProductionListButton closes the Child set and, like ViewStock_TotalButton, is
            ''' typed as a plain GridColumn.
            ''' </summary>
            Public Shared Property EditProductionListButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure
    End Structure
    ''' <summary>
    ''' StockAllocationGrid_Columns follows the same Shared-property pattern as
    ''' JobProduct_TotalGrid_Columns but shares none of its storage. A JobID column assigned here is
    ''' therefore unrelated to either JobID declared above.
    ''' </summary>
    Friend Structure StockAllocationGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties are named in upper case, unlike the rest of the members, but
        ''' they are still plain GridColumn references that hold Nothing until assigned.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockAllocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PostSeparator41098 has no counterpart in the other structures. A property of the same
        ''' name elsewhere would still be separate storage, because each nested structure owns its
        ''' own Shared members.
        ''' </summary>
        Public Shared Property PostSeparator41098 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineNoText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeliveryStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemPrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LinePrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeliveryPrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TotalLinePrice As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' EditPurchaseOrderButton is the last member, and it shares the GridColumn type used by
        ''' every other column in this structure.
        ''' </summary>
        Public Shared Property EditPurchaseOrderButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure
End Class
End Namespace
