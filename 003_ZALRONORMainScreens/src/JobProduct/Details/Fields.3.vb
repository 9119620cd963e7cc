Namespace JobProduct.Details
Partial Public Class Fields
    Implements IFields

#Region "Tabs, Grids, Columns"


    ''' <summary>
    ''' Only Shared fields are declared, so an instance of this structure carries no data. The
    ''' fields are one set of column references per application domain, shared by every open copy of
    ''' the screen, and assigning a field replaces that column for all of them.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' These fields are WithEvents, so assigning a new column moves any Handles-clause handlers
        ''' from the old column to the new one. Setting a field to Nothing leaves those handlers
        ''' with no source.
        ''' </summary>
        Public Shared WithEvents COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents FilterProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents HasProductOption As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsNotProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsProductSelection As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents JobProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductOptionID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Columns for the child rows. Several names repeat the parent's, such as JobID,
        ''' ProductName and ItemQty, but Grid_Columns.Child.ItemQty and Grid_Columns.ItemQty are
        ''' separate fields. A handler or lookup must name the right level.
        ''' </summary>
        Public Structure Child
            Public Shared WithEvents IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents JobProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents JobProductItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents ItemQty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared WithEvents EditJobProductItemButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Structure

    Partial Friend Structure JobProduct_TotalGrid_Columns
        ''' <summary>
        ''' The status and error columns repeat those in Grid_Columns but are separate fields. Each
        ''' grid keeps its own column objects, and setting one leaves the other unchanged.
        ''' </summary>
        Public Shared WithEvents COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsCurrent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsInStock As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsNotConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsOnOrder As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsPurchaseReq As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents JobID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents RowNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents PostSeparator40959 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductCode As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ProductOptionName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents IsConsumable As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents BOMQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents TotalCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents PostSeparator41732 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents UsedQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents PurchaseQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents AllocatedCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents RequiredQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents RequiredCost As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents PreSeparator41135 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents PendingQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents AvailableQty As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared WithEvents ViewStock_TotalButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

#End Region

End Class
End Namespace
