' Part of the Fields class, holding settable references to grid and label controls plus one
' nullable ID; this part has no logic, so every value stays Nothing until other code assigns it.
Namespace JobProduct.Details
    Partial Public Class Fields
        Implements IFields

        Public Property StockAllocation_PurchaseOrderIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Being Integer?, this can hold no ID at all, which differs from zero.
        ''' </summary>
        Public Property NewProductionListID As Integer?
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property JobProduct_TotalGrid As RalnoRo.WinForms.Controls.Grids.Grid

        Public Property StockAllocationGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property BOMCostingGrid As RalnoRo.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Kept as a separate property from its grid.
        ''' </summary>
        Public Property BOMCostingGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property BOMSignOutGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property BOMSignOutGrid_Label As RalnoRo.WinForms.Controls.Labels.Label

    End Class
End Namespace
